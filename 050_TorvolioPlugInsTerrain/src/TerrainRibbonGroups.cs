namespace Torvolio.Plugins.Terrain
{
	/// <summary>
	/// The groups of the terrain ribbon tab that the plug-in puts its tools into; the name is the
	/// group's key (RibbonGroup0 is the group the category is added under).
	/// </summary>
	public enum TerrainRibbonGroups
	{
		RibbonGroup0,
		RibbonGroup1,
		RibbonGroup2,
		RibbonGroup3,
		RibbonGroup4,
		RibbonGroup5,
		RibbonGroup6,
	}
}
