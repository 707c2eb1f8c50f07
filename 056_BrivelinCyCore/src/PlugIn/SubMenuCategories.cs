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
		OutputLists,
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
	}
}
