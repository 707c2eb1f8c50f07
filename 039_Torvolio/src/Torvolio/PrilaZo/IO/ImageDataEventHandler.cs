/*
 * Delegate type for handlers of events that carry ImageDataEventArgs.
 */
namespace Torvolio.PrilaZo.IO {
    public delegate void ImageDataEventHandler(object sender, ImageDataEventArgs e);
}
