namespace Torvolio.CyCore
{
	/// <summary>
	/// The menus of the main window's menu bar that core tools are added to.
	/// </summary>
	public enum ApplicationMenubarEntry
	{
		views,
		Tools
	}
}
