namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// When a <see cref="PlugInMenuEntry"/> is enabled.
	/// </summary>
	public enum MenuEntryActivation
	{
		/// <summary>enabled while a document is open</summary>
		None,
		/// <summary>enabled also without a document</summary>
		Active,
		// named by the plug-ins (solar plants, roof construction, quantity survey), each its own
		ButtonClick,
		StaticAndDynamic,
		NoDocOrWorksessions,
		// named by the DXF import (043 DxfImport.cs) and the start wizard (057 StartWizard.cs), each its own
		Always,
		ActiveAndBlocked,
		// named by the ArCon XML import (024 ArConXmlImport.cs) for its entry that is enabled only while a document is open;
		// its own value, which the window treats as every value but Active
		DocumentAvailable
	}
}
