namespace Torvolio.CyPlugIn
{
	/// <summary>
	/// The state a plug-in gives a tool button of the main window.
	/// </summary>
	public enum ToolButtonState
	{
		Enabled,
		Disabled,
		Hidden,
		Visible
	}
}
