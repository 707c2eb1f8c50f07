using System;

namespace Torvolio.CyGUI.Base
{
	public enum DialogChangeReason
	{
		Unknown,
		VisualParamChanged,
		VisualSubParamChanged,
		NonVisualParamChanged,
		MaterialChanged,
		TextureTransformed,
		VisualHelperChanged,
		ApplyData,
		FinishingDialog,
		// named by the pages that raise them and the elements that handle them, each its own
		Refresh,
		Valid,
		Update,
		OK,
		Apply,
		OnVisualize,
		UserChanges,
		MaterialsUpdated,
		AttributesUpdated,
		All,
		BaseProperties,
		Display,
		ReApply,
		Style,
		Cancel,
		ResetFireSurface,
		UserDataTable,
		Other,
		ValueChanged,
		OnInput,
		Initialization,
		Defaults,
		DataChanged,
		LayoutChanged,
		LineChanged,
		HeightChanged,
		ObjectChanged,
		ObjectReshaped,
		Applied,
		Reset,
		PropertiesChanged,
		Reinit,
		VisuChanged,
		ValidationError,
		ValidationSuccessful,
		Geometry,
		DialogDataChange,
		PreviewInit,
		Interactive,
		LeavePage,
		ControlState,
		PreviewData,
		ValueModified,
		DataModified,
		PropSetType,
		ParameterChanged,
		ImageChanged,
		SelectionChanged,
		Material,
		Properties,
		SolidTree,
		PreviewBtn,
		DataBtn,
		Data,
		AppearanceChanged,
		NewProperty,
		TranslateProperty,
		ChangedSingleValue,
		ChangedMultipleValues,
		ChangedList,
		ResetValues,
		EditLast,
		CopyLast,
		ReferenceChange,
		CursorMove,
		Mutation,
		TransformationOnly,
		DataTransfer,
		ApplyMaterialDeltas,
		ApplyProperties,
		LineVisibility,
		XYPositionFinished,
		ValueApplied,
		DataApplied,
		CancelDialog,
		TempDataApplied,
		Preview,
		PageDataChanged,
		PROPERTY_CHANGED,
		VALIDATE,
		Commit,
		ValueChange,
		DataValueChanged,
		StateChanged,
		NodeSelected,
		DialogPageActivated
	}

	/// <summary>
	/// Bit flags that may be combined. The values skip 8, 128, 1024 and 2048; new flags must not
	/// reuse the bits that are already taken.
	/// </summary>
	// long: the flags that the dialogs name take more bits than an Int32 has free; no file reads them as an Int32
	[Flags]
	public enum DialogCreateFlags : long
	{
		None = 0,
		ApplyButton = 1,
		DefaultButton = 2,
		HelpButton = 4,
		PresetNewButton = 16,
		PresetOpenButton = 32,
		PresetSaveButton = 64,
		SizableArrow = 256,
		Preview3DButton = 512,
		OptionsButton = 1024,
		/// <summary>
		/// 4096 leaves bit 2048 unused between OptionsButton and this flag.
		/// </summary>
		HtmlHelpButton = 4096,
		// named by the ACP loader
		ResizableDialog = 8192,
		DataFeedbackBottom = 16384,
		CenterParent = 32768,
		FixedDialog = 65536,
		// named by the dialogs that are made with them, each its own bit
		dcfSimple = 1L << 17,
		AppFlags = 1L << 18,
		NoContextHelpButton = 1L << 19,
		Default = 1L << 20,
		MaximizeButton = 1L << 21,
		Standard = 1L << 22,
		CreateListFromList = 1L << 23,
		CreateForm_Modeless = 1L << 24,
		PlacementOnCloseWithSwitch = 1L << 25,
		SourceStyleBrowse = 1L << 26,
		ImageStyleNormal = 1L << 27,
		ShowTree = 1L << 28,
		Modal = 1L << 29,
		Preview = 1L << 30,
		ResetToDefaults = 1L << 31,
		OKButton = 1L << 32,
		CancelButton = 1L << 33,
		OpenBrowserWithLink = 1L << 34,
		Licensing = 1L << 35,
		HidePlaces = 1L << 36,
		AutoAdjustDialogSize = 1L << 37,
		FloatingCaption = 1L << 38,
		SizeableWithSizeGrip = 1L << 39,
		All = ~None,
	}

	public enum DialogDataEventType
	{
		UpdateDialog,
		UpdateDialogUI,
		AppliedToObject,
		AppliedToData,
		DialogRequest
	}

	public enum DialogHelpType
	{
		HtmlPage,
		Content,
		Search,
		Index
	}

	public enum DialogRequestType
	{
		InsertDialogPage,
		RemoveDialogPage
	}

	public enum PageDialogType
	{
		ListDialog,
		TreeDialog
	}

	/// <summary>
	/// Sets which data objects get the event: from the first page only, the selected page, all
	/// pages, or each data object only once.
	/// </summary>
	public enum PageEventHandlingType
	{
		FirstPageDataObject,
		FirstPageDataParent,
		SelectedPageDataObject,
		SelectedPageDataParent,
		AllPages,
		EachDataObjectOnce,
		EditBaseObjectProperty,
		ModifyReferencingOpenings,
		// named by the objects that prepare their page dialogs, each its own (the dialog treats them as FirstPageDataObject,
		// its default)
		SendAllEventsToParent,
		Shared,
		None,
		FromPrepare,
		Timer,
		FromData,
		Override,
		AlwaysIgnore,
		AllSheets,
		ViaApply,
		TewakeGeometry,
		PassThroughOnly,
		PageDialog,
		DataEventHandlers,
		EnablePreview,
		PreventDefault,
		OnlyOnOk,
		OnPropertyChanged,
		PageCustomHandling,
		InstantEvents,
		ConstructAndTransform,
		Off,
		IgnoreEvents,
		NotifyAll,
		NotHandledByAplication,
		CreateNew,
		UseExisting,
		FullNotify,
		UpdateEveryValueChange,
		ApplyOnForceCloseWindow,
		CurrentPage,
		NoTouch,
		Ignore,
		DefaultsAndPreview,
		Data,
		OnDeactivation,
		FinalizeForAccept,
		OnActivation,
		Exclusive,
		On,
		Custom,
		SubscribeAll,
		SubscribeExcept3D,
		InitializeObject,
		Dialog,
		Validate,
		DataEventAppliesAll
	}

	public enum TypeNameCase
	{
		Singular,
		Plural,
		Genitive,
		/// <summary>
		/// The technical name of the type.
		/// </summary>
		Technical,
		/// <summary>
		/// The name given to an object of the type that has no name of its own.
		/// </summary>
		Unnamed,
		ShortTypeName,
		LongTypeName,
		/// <summary>
		/// The name of the type in tree views.
		/// </summary>
		TreeViewTypeName,
		/// <summary>
		/// The name of the type's references (edit) page.
		/// </summary>
		EditReference,
		AllUpperCase,
		AllSmallerCase,
		FirstUpperCase,
		Default,
		Lower,
		// 060_Torvolio/src/Torvolio/CaltaRa/Elements/Wiring/BaseWire.cs answers SINGULAR, PLURAL and GENITIVE with the strings
		// for which its twin 060_Torvolio/src/Brivelin/CyAEC/Elements/Wiring/BaseWire.cs answers Singular, Plural and Genitive
		SINGULAR = Singular,
		PLURAL = Plural,
		GENITIVE = Genitive,
		// 060_Torvolio/src/Torvolio/CaltaRa/Elements/BaseSolarPlant.cs names its undo entry with CaseSensitiveSingular where its
		// twin 060_Torvolio/src/Brivelin/CyAEC/Elements/BaseSolarPlant.cs names it with Singular
		CaseSensitiveSingular = Singular,
		// 028_TorvolioPlugInsSolarPlants/src/Flat/GenericFlatOpposed/GenericFlatOpposedElement.cs answers Dative with the genitive
		// string where its twin 058_Torvolio/src/Torvolio/PlugIns/SolarPlants/Flat/GenericFlatOpposed/GenericFlatOpposedElement.cs answers Genitive
		Dative = Genitive,
		// named by the objects' type names and their callers, each its own
		ToLower,
		AsIs,
		Single,
		CollPresentation,
		Context,
		PreserveName,
		SingularCapitalized,
		PluralCapitalized,
		Full,
		Short,
		ExShort,
		up,
		up_m,
		low,
		eOne,
		ePlural,
		plural,
		singular,
		TypeName_Nominative_Plural,
		TypeName_Genitive,
		none,
		genitiv,
		Undefined,
		Title,
		Sentence,
		Upper,
		Normal,
		Icap,
		FirstUpper,
		LowerCase,
		technical,
		Configured,
		Plain,
		SingularUpperCase,
		NoCase,
		Genetive,
		DefaultSingular,
		DefaultPlural,
		DefaultGenitive,
		Nominative,
		Nominative_Plural,
		UpperSingular,
		NAME,
		CamelCase,
		Name,
		SingularText,
		UpperCase,
		LocalizedUserName,
		// 060_Torvolio/src/Torvolio/CaltaRa/Elements/BaseSolarPlant.cs answers CaseSensitivePlural and CaseSensitiveGenetive with the
		// strings for which its twin 060_Torvolio/src/Brivelin/CyAEC/Elements/BaseSolarPlant.cs answers Plural and Genitive
		CaseSensitivePlural = Plural,
		CaseSensitiveGenetive = Genitive,
		// 060_Torvolio/src/Torvolio/CaltaRa/Elements/BaseStripFoundation.cs answers SingularForm, PluralForm and GenitiveForm with the
		// strings for which its twin 060_Torvolio/src/Brivelin/CyAEC/Elements/BaseStripFoundation.cs answers Singular, Plural and Genetive
		SingularForm = Singular,
		PluralForm = Plural,
		GenitiveForm = Genetive
	}

	/// <summary>
	/// Outcome of updating a dialog from data. The Invalid values mean the data was rejected, and
	/// DialogIndeterminate means mixed values.
	/// </summary>
	public enum UpdateDialogDataResult
	{
		NoOperation,
		DataTypeInvalid,
		DataValidated,
		DataInvalid,
		DialogUpdated,
		DialogIndeterminate,
		OK,
		Failed,
		DataUpdated,
		// named by the ACP loader
		Busy,
		ControlsUpdated,
		DataNull,
		DataRead,
		DataUpdateCalled,
		DataWritten,
		IllegalArgument,
		InvalidData,
		NoError_DialogUpdated,
		NotHandled,
		// named by the pages as they fill their controls from the data, each its own
		AllNew,
		AllUpdated,
		AllValuesTransfered,
		Ambigious,
		ChangedPage,
		Collected,
		Control,
		DataBaseChanged,
		DataDisplayed,
		DataFilled,
		DataOK,
		DataReadOnly,
		DataSuccessfullyRetrieved,
		DataToControlsTransferred,
		DataToDialogSuccessful,
		DataTransferredToControls,
		DataUpdated_WOActualizingDialogData,
		Default,
		Dialog,
		DialogChanged,
		DialogOnlyChanged,
		DialogValuesToControls,
		Display,
		DisplayToData,
		DoData,
		eOk_updateView,
		FilledUpdateView,
		FromDataObject,
		FromDataToDialog,
		FromObject,
		FullUpdateOk,
		getDone,
		GetValueSuccess,
		GUI,
		Inactive,
		InControls,
		InitFromData,
		InProgress,
		Load,
		LoadDataToUI,
		Loaded,
		loaded,
		ManagementDataUpdated,
		modified,
		NO,
		NotEnableOK,
		ok,
		OK_DataNotChanged,
		OkReportChange,
		PageUpdated,
		ParamsRetrieved,
		Passed,
		PutValues,
		ReadFromData,
		Redraw,
		Refresh,
		RefreshDialog,
		Refreshed,
		Reload,
		Retrieved,
		Set,
		SetControlPropertyRecursively,
		SetControls,
		SetDataSucceeded,
		SetDialogDataOk,
		StoppedNoChange,
		SuccessfulNotParent,
		TextChanged,
		TransferredDataToControls,
		UpdateCanceled,
		UpdatedControl,
		UpdatedControlPanel,
		UpdatedDefaults,
		UpdateDialogDataSetPageControls,
		UpdateFromSource,
		UpdateOnlyThisForm,
		UpdateRetry,
		UpdateSucceedContinue,
		UpdateSuccessfulContinueUpdate,
		UpdateUI,
		UpdatingNecessary,
		Uptodate,
		ValueEqualized,
		ValuesTransferred,
		ValuesValidated,
		Write,
		// 060_Torvolio/src/Brivelin/CyAEC/Elements/Wiring/WirePropertiesPage.cs answers UpdateDialog where its twin
		// 060_Torvolio/src/Torvolio/CaltaRa/Elements/Wiring/WirePropertiesPage.cs answers DialogUpdated, after filling the controls
		UpdateDialog = DialogUpdated,
		// 060_Torvolio/src/Torvolio/CaltaRa/Controls/OpeningConstruction/BarPositionDialog.cs answers UpdatedDialog where its twin
		// 060_Torvolio/src/Brivelin/CyAEC/Controls/OpeningConstruction/BarPositionDialog.cs answers UpdateDialog
		UpdatedDialog = UpdateDialog,
		// 021_Torvolio/src/Torvolio/PlugIns/Quantities/Export/RoomBookDataPage.cs answers Initialized where its twin
		// 021_Torvolio/src/Brivelin/PlugIns/Quantities/Export/RoomBookDataPage.cs answers InControls
		Initialized = InControls,
	}
}
