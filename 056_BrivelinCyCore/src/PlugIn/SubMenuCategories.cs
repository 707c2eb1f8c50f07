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
	}
}
