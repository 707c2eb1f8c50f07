using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The main window's toolbars a plug-in can add tools to.
	/// </summary>
	public enum ApplicationToolbars
	{
		Window,
		SimplePlugIn,
		Standard,
		StandardTools,
		Taskbar,
		ToolBar3G,
		View,
		View3D,
		Type4,
		// named by the document viewer (035 DocumentViewer.Initialize.cs)
		FoilToolbar,
		// named by the constructional parts (014 ConstructionalParts.Initialize.cs, the ceiling on/off button)
		ViewZoom,
	}
}
