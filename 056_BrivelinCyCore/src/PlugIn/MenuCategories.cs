namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// The main menus of the main window that plug-in menu entries go into.
	/// </summary>
	public enum MenuCategories
	{
		File,
		// the item list 2D plug-in hands its list entry as (MenuCategories)60 with (SubMenuCategories)610
		Output = 60,
		View,
		Settings,
		SettingsMenu,
		Config,
		Tools,
		Insert,
		PlugIns,
		Scripting,
		Information,
		Help,
		// named by the surface editor
		Reports,
		// named by the plug-ins
		Project_Tools,
		User_Plugins,
		Navigate,
		PlugIn,
		FileExport,
		Desk3D,
		Applications,
		AppOptionsAuditEpwPlugIns,
		HelpInformation,
		FileImport,
	}
}
