namespace Torvolio.CyCore
{
	/// <summary>
	/// The groups of the building ribbon tabs that a plug-in can add tools to; the name is the group's key.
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
