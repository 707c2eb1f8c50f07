/*
 * Delegate for status ticks, which receives only StatusTickEventArgs and no sender.
 */
namespace Torvolio.PrilaZo.Threading {
    public delegate void StatusTickHandler(StatusTickEventArgs args);
}
