namespace Torvolio.CyCore
{
	/// <summary>
	/// The main window's ribbon tabs a plug-in can add groups and tools to; the name is the tab's key.
	/// </summary>
	public enum ApplicationRibbonTabs
	{
		None,
		NoRibbonTab,
		Application,
		Home,
		Building,
		Construction,
		Condruction,
		Structures,
		Edit,
		Modifications,
		Layout,
		Terrain,
		View,
		ViewZoom,
		View3D,
		SceneExplorer,
		Wizards,
		AddIns,
		Help,
		RibbonBUILDING,
		RibbonCONSTRUCTION,
		RibbonEDIT,
		RibbonHELP,
		RibbonLAYOUT,
		RibbonTERRAIN,
		RibbonVIEW,
		RibbonVIEW3D,
		// named by the surface editor
		Insert,
		// named by the stair construction and the 2D graphics plug-ins, each its own
		Build,
		WorkPlane,
		// named by the plan composition plug-in (061 PlanComposition.cs), its own
		Apps,
	}
}
