using System;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// Handles the right click on a plug-in tool (usually: show its properties) in the active view.
	/// </summary>
	public delegate void ToolRightClickEventHandler(IView activeView, Guid toolId);
}
