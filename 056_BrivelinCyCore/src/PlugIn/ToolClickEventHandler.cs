using System;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// Handles the click on a plug-in tool (toolbar, ribbon or menu) in the active view.
	/// </summary>
	public delegate void ToolClickEventHandler(IView activeView, Guid toolId);
}
