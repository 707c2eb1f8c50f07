namespace Torvolio.CyCore
{
	/// <summary>
	/// The groups of the main window's construction ribbon tabs that a plug-in can add tools to; the
	/// name is the group's key (like BuildingRibbonGroups). Named by the surface editor.
	/// </summary>
	public enum ConstructionRibbonGroups
	{
		Gable,
	}
}
