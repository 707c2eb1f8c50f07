using System.Drawing.Imaging;

namespace Torvolio.PlugIns.SolarPlants.Export
{
    /// <summary>
    /// Size and file format of an image made from a view for the parts list report.
    /// </summary>
    internal class RenderSettings
    {
        /// <summary>
        /// The file format of the image; JPEG unless set otherwise.
        /// </summary>
        internal ImageFormat CurrentFileFormat { get; set; } = ImageFormat.Jpeg;

        /// <summary>
        /// The width of the image in pixels.
        /// </summary>
        internal int ImageWidth { get; set; }

        /// <summary>
        /// The height of the image in pixels.
        /// </summary>
        internal int ImageHeight { get; set; }
    }
}
