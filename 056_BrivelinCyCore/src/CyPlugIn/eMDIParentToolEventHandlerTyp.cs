namespace Torvolio.CyPlugIn
{
	/// <summary>
	/// What happened to a tool of the main window (<see cref="MDIParentToolEventHandlerArgs.typ"/>).
	/// </summary>
	public enum eMDIParentToolEventHandlerTyp
	{
		Click,
		MouseDown,
		MouseUp,
		MouseClick,
		ToolClick,
		GetTooltip,
		UnSynchronized
	}
}
