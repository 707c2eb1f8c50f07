/*
 * Delegate for thread sink events, which receives a sender and ThreadSinkEventArgs.
 */
namespace Torvolio.PrilaZo.Threading {
    public delegate void ThreadSinkEventHandler(object sender, ThreadSinkEventArgs args);
}
