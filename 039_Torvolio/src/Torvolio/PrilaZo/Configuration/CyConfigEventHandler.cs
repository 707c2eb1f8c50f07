/*
 * Delegate type for handlers of configuration events, which receive a sender and
 * CyConfigEventArgs.
 */
namespace Torvolio.PrilaZo.Configuration {
    public delegate void CyConfigEventHandler(object sender, CyConfigEventArgs e);
}
