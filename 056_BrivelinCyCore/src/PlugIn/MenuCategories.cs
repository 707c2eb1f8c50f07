namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// The main menus of the main window that plug-in menu entries go into.
	/// </summary>
	public enum MenuCategories
	{
		File,
		Output,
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
	}
}
