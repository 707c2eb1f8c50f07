namespace Torvolio.CyCore
{
	/// <summary>
	/// The groups of the main window's editing ribbon tabs that a plug-in can add its edit tools
	/// to; the name is the group's key.
	/// </summary>
	public enum EditRibbonGroups
	{
		Edit,
		Building,
		ModifyGeometry,
		GroupEditWall,
		GroupEditBuilding,
	}
}
