namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// Handles the click on a plug-in menu entry in the active view; key is the entry's key.
	/// </summary>
	public delegate void MenuEntryEventHandler(IView activeView, string key);
}
