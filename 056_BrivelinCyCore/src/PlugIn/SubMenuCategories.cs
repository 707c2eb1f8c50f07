namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// The groups within the main menus that plug-in menu entries go into.
	/// </summary>
	public enum SubMenuCategories
	{
		FileNew,
		FileImport,
		FileHelp,
		FileManuals,
		Output2DFormats,
		Output3DOutput,
		OutputBatch,
		OutputCNC,
		// the list entries of the Output menu; the item list 2D plug-in hands its entry by this value
		OutputLists = 610,
		OutputReports,
		OutputRoombook,
		ViewForms,
		ViewOptions,
		ViewOther,
		ViewUserInterface,
		Settings,
		SettingsOther,
		ConfigPlugIn,
		ToolsPlugIns,
		ToolsScripting,
		AssembleCredo,
		AssembleSourceCode,
		InfoSeminars,
		InfoWebLinks,
		Help,
		HelpPlugIn,
		HelpOther,
		Help_HelpTopics,
		// named by the ACP loader
		PlugInAbout,
		// named by the surface editor
		Reports_PlugInReports,
		// named by the plug-ins
		Project_Reports,
		User_Pulgins,
		Views,
		ResultsColored,
		All,
		Isometrics,
		ToolsUserPlugIns,
		SettingsUserPlugIns,
		FileUserPlugIns,
		ViewWindows,
		Import,
		PlugIn,
		FileExportStandard,
		Planwork,
		CustomPlugInApp,
		AppPlugIns,
		HelpPlugin,
		FileImport_Plans,
		Help_Plugins,
		BuildingPlanning,
		// named by the ArCon XML import (024 ArConXmlImport.cs) for its help entry, its own
		PlugIns,
		// named by the AshWeb plug-in (030 AshWeb.cs) beside PlugIns for its help entries, its own
		TeachingMaterial,
		// the same as another member: the window's placing of plug-in entries, 003 MDIParent.PlugInMenus.cs, names these where
		// its twin 075 MdiParent.Methods.cs names the members they stand for, menu for menu
		View = ViewForms,
		ViewSettings = ViewOptions,
		Output = OutputReports,
		OutputToPrint = OutputLists,
		OutputListDataToPrint = OutputRoombook,
		Output2D2Img = Output2DFormats,
		Output3D = Output3DOutput,
		OutputGCode = OutputBatch,
		Mach = OutputCNC,
	}
}
