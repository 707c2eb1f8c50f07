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
		Visible,
		// 003_TorvolioZenlaFen/src/MDIParent.ToolbarTools.cs (EditToolButtonState) switches on these names where its twin
		// 075_TorvolioZenlaFen/src/MDIParent.ToolbarTools.cs tests Disabled, Enabled, Hidden and Visible, with the same actions.
		ToolDisabled = Disabled,
		ToolEnabled = Enabled,
		ToolHide = Hidden,
		ToolShow = Visible
	}
}
