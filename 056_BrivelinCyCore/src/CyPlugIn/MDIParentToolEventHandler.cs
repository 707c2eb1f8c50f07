namespace Torvolio.CyPlugIn
{
	/// <summary>
	/// Handles a click or mouse event on a tool of the main window's toolbars and ribbon.
	/// </summary>
	public delegate void MDIParentToolEventHandler(MDIParentToolEventHandlerArgs args);
}
