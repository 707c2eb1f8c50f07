using System;

namespace evrilix.ListLabel14
{
	#region Public Enums

	/// <summary>
	/// Indicates the types of control over button visibility and behavior.
	/// </summary>
	public enum LlViewerButtonState
	{
		/// <summary>
		/// Button is enabled.
		/// </summary>
		Enabled = 1,

		/// <summary>
		/// Button is disabled.
		/// </summary>
		Disabled = 2,

		/// <summary>
		/// Button is invisible.
		/// </summary>
		Hidden = -1
	}

	/// <summary>
	/// Indicates what units you can use to compute the value of very object tracked by the ObjectTracking event.  
	/// </summary>
	public enum LlUnits
	{
		/// <summary>
		/// 1/10 Millimeter.
		/// </summary>
		Millimeter_1_10 = 0,
		/// <summary>
		/// 1/100 Inch.
		/// </summary>
		Inch_1_100 = 1,
		/// <summary>
		/// 1/1000 Inch.
		/// </summary>
		Inch_1_1000 = 2,
		/// <summary>
		/// Operating system measure unit. This enumeration member supplies 
		/// either the (<see cref="Inch_1_100"/>) or the <see cref="Millimeter_1_10"/> 
		/// settings.
		/// </summary>
		SysDefault = 3,
		/// <summary>
		/// Operatingt system measure unit LoRes.
		/// </summary>
		SysDefaultLoRes = 4,
		/// <summary>
		/// Operatingt system measure unit HiRes.
		/// </summary>
		SysDefaultHiRes = 7,
		/// <summary>
		/// 1/100 Millimeter.
		/// </summary>
		Millimeter_1_100 = 5,
		/// <summary>
		/// 1/1000 Millimeter.
		/// </summary>
		Millimeter_1_1000 = 6,
		SystemDefault = 8

	} ;

	/// <summary>
	/// Indicates the types of actions registered by the viewer. 
	/// Passed by the ViewEventArgs.Action argument of the 
	/// <see cref="evrilix.ListLabel14.LlViewer.ViewFunctionCall">View function call event.</see>
	/// </summary>
	public enum LlViewerAction
	{
		/// <summary>
		/// Registers a request for the first document page.
		/// </summary>
		FirstPage = 102,
		/// <summary>
		/// Registers a request for the last document page.
		/// </summary>
		LastPage = 103,
		/// <summary>
		/// Registers a request for the previous document page.
		/// </summary>
		PreviousPage = 104,
		/// <summary>
		/// Registers a request for the next document page.
		/// </summary>
		NextPage = 105,
		/// <summary>
		/// Registers a request for zooming.
		/// </summary>
		ZoomTimes2 = 100,
		/// <summary>
		/// Registers a request for zooming with a 100% factor.
		/// </summary>
		ZoomRevert = 101,
		/// <summary>
		/// Registers a request for zooming to fit the page to the viewer window.
		/// </summary>
		ZoomFit = 108,
		/// <summary>
		/// Registers a request for printing.
		/// </summary>
		PrintPage = 112,
		/// <summary>
		/// Registers a request for printing pages within an individually defined page range.
		/// </summary>
		PrintPagerange = 113,
		/// <summary>
		/// Registers a request for sending e-mail.
		/// </summary>
		SendTo = 115,
		/// <summary>
		/// Registers a request for exporting the document.
		/// </summary>
		SaveAs = 116,
		/// <summary>
		/// Registers a request for fax.
		/// </summary>
		Fax = 117,
		/// <summary>
		/// Registers a request for closing the preview window.
		/// </summary>
		Exit = 114,
		/// <summary>
		/// Registers a request for displaying the current page combobox.
		/// </summary>
		PageCombo = 124,
		/// <summary>
		/// Registers a request for displaying the zoom combobox.
		/// </summary>
		ZoomCombo = 125,
		/// <summary>
		/// Registers a request for displaying the fullscreen page view.
		/// </summary>
		SlideshowMode = 126
	}
	
	/// <summary>
	/// Version enumeration is used to retrieve version information from the .NET assembly.
	/// </summary>
	public enum LlVersion
	{
		/// <summary>
		/// The major version number.
		/// </summary>
		Major = 1,
		/// <summary>
		/// The minor version number.
		/// </summary>
		Minor = 2,
		/// <summary>
		/// Serial number low order.
		/// </summary>
		SerialNumber_LO = 3,
		/// <summary>
		/// Serial number high order.
		/// </summary>
		SerialNumber_HI = 4,
		/// <summary>
		/// OEM version.
		/// </summary>
		OEM_Number = 5
	}

	/// <summary>
	/// The display options for the viewer.
	/// </summary>
	public enum LlUIStyle
	{
		/// <summary>
		/// Default user interface.
		/// </summary>
		Standard = 0,
		/// <summary>
		/// Version 2000 style user interface.
		/// </summary>
		OfficeXP = 1,
		/// <summary>
		/// Version 2003 style user interface.
		/// </summary>
		Office2003 = 2

	}

	/// <summary>
	/// Selects how the zoom argument value is read: as a factor or as a percentage. Check which
	/// mode is in effect before converting a value between the two.
	/// </summary>
	public enum LlZoomMode
	{
		/// <summary>
		/// The argument value provides the new factor.
		/// </summary>
		Factor = 0,
		/// <summary>
		/// The argument value provides the new percentage.
		/// </summary>
		Percentage = 1,
		PercentZoomFactor = 2
	}

	/// <summary>
	/// Viewer zoom options
	/// </summary>
	public enum LlZoomPredefined
	{
		/// <summary>
		/// Fits the given document to the formview's width.
		/// </summary>
		PageWidth = -100,
		/// <summary>
		/// Fits the given document to the formview.
		/// </summary>
		CompletePage = 100
	} 

	/// <summary>
	/// Used by the <see cref="IMailProfileProvider"/> interface
	/// to specify the settings the new e-mail profile should apply to.
	/// </summary>
	public enum LsMailConfigurationFlags
	{
		/// <summary>
		/// No application settings will be referenced.
		/// </summary>
		Global = 1,
		/// <summary>
		/// The current user profile will be applied.
		/// </summary>
		User = 2,
		/// <summary>
		/// The mail provider profile will be applied.
		/// </summary>
		Provider = 4
	}
	#endregion

	#region Internal Enums

	/// <summary>
	/// Option identifiers for objects. The members from Language to ChangesDC take implicit values
	/// that follow one another, so Language is 1, Debug is 2 and ChangesDC is 14. Inserting or
	/// reordering a member in that run shifts every value after it.
	/// </summary>
	internal enum LlxObjectOptions : int
	{
		/// <summary>
		/// The implicit numbering of the members below starts from this explicit value.
		/// </summary>
		Language = 1,
		Debug,
		CatchWidth,
		UsableInCell,
		UsableAsObject,
		Placement,
		HLibrary,
		DeviceResolutionX,
		DeviceResulutionY,
		/// <summary>
		/// This member and the ones after it in the run depend on the order above. With Language =
		/// 1, this one is 10 and HelpID is 11.
		/// </summary>
		IsChartingObject,
		HelpID, 
		AutoSortAXIS,
		PrinterDC,
		ChangesDC,
		/// <summary>
		/// Explicit values resume here, so nothing from 15 to 24 is defined by this enum. Adding
		/// members after ChangesDC would take 15, 16 and so on without colliding with 25.
		/// </summary>
		WantsExportFormat = 25,
		UsableInStaticCell = 26
	}

	#endregion Internal Enums
}
