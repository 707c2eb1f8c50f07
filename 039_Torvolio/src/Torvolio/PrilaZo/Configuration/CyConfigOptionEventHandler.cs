/*
 * Delegate type for handlers of configuration option events, which receive a sender and
 * CyConfigOptionEventArgs.
 */
namespace Torvolio.PrilaZo.Configuration {
    public delegate void CyConfigOptionEventHandler(object sender, CyConfigOptionEventArgs e);
}
