using System;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// How a tool shows in the toolbars and ribbon.
	/// </summary>
	public enum eToolBarSetting
	{
		visible,
		invisible,
		Hidden,
		IsEnabled,
		Show,
		SubToolBar,
	}
}
