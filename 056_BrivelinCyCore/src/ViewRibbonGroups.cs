namespace Torvolio.CyCore
{
	/// <summary>
	/// The groups of the main window's view ribbon tab that a plug-in can add tools to; the name
	/// is the group's key.
	/// </summary>
	public enum ViewRibbonGroups
	{
		Visibility,
	}
}
