/*
 * Declares nine event handler signatures for the dialog framework, each taking the sender and its
 * own event-args type. CyListBar raises ItemClick through CyListBarItemClickEventHandler and
 * SelectionChanged through CyListBarItemEventHandler, passing itself as sender.
 */
namespace Torvolio.CyGUI.Base
{
	public delegate void AddDialogPagesEventHandler(object sender, AddDialogPagesEventArgs e);
	public delegate void CyDialogRequestEventHandler(object sender, CyDialogRequestEventArgs e);
	public delegate void CyFinishDialogEventHandler(object sender, CyFinishDialogEventArgs e);
	public delegate void CyInitDialogEventHandler(object sender, CyInitDialogEventArgs e);
	public delegate void CyListBarItemClickEventHandler(object sender, CyListBarItemClickEventArgs e);
	public delegate void CyListBarItemEventHandler(object sender, CyListBarItemEventArgs e);
	public delegate void CyPageTabOutHandler(object sender, CyPageTabOutEventArgs e);
	public delegate void CyUpdateDialogEventHandler(object sender, CyUpdateDialogEventArgs e);
	public delegate void OptionsEventHandler(object sender, OptionsEventArgs e);
}
