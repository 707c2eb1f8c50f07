namespace Torvolio.CyCore
{
	/// <summary>
	/// The groups of the main window's building ribbon tabs that a plug-in can add tools to; the name
	/// is the group's key (like HelpRibbonGroups).
	/// </summary>
	public enum BuildingRibbonGroups
	{
		Building,
		BuildingPlaning,
		CommonBuilding,
		GroupBuilding,
		Construction,
		Roof,
		Stairs,
	}
}
