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
		FinishingDialog
	}

	/// <summary>
	/// Bit flags that may be combined. The values skip 8, 128, 1024 and 2048; new flags must not
	/// reuse the bits that are already taken.
	/// </summary>
	[Flags]
	public enum DialogCreateFlags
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
		ModifyReferencingOpenings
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
		Dative = Genitive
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
		// named by the pages' first-commit results of UpdateDialogData, each its own
		Abort,
		AllChanges,
		AlreadyUpdating,
		Applied,
		Apply,
		ApplyValueSuccess,
		Applyable,
		Canceled,
		CanceledDataError,
		Cancelled,
		CancelledOrNoData,
		Changed,
		ChangedModel,
		ChangesDetected,
		ChildExchanged,
		CollectValues,
		ComputationFailed,
		Continue,
		ControlsToData,
		ControlsToDialogValues,
		Data,
		DataApplied,
		DataChanged,
		DataError,
		DataIsNotValid,
		DataNotUpdated,
		DataNotYetExchanged,
		DataOk,
		DataOrSelectionNull,
		DataStructureUpdated,
		DataSuccessfullyApplied,
		DataSyncNecessary,
		DataToControls,
		DataToDisplay,
		DataTransferredToBaseObject,
		DataUnusable,
		DataUpdateIgnored,
		DataValid,
		DataValuesCorrected,
		DialogData,
		DialogDataTransferred,
		DialogDataUnassigned,
		DialogDataUpdated,
		DialogPageChanged,
		DialogToDataSuccessful,
		Disable,
		Disseminated,
		Empty,
		EnableOK,
		ErrorCancel,
		ErrorInvalidData,
		ErrorLoadingData,
		ErrorSetData,
		Error_AlreadyUpdating,
		Error_GetDialogDataFailed,
		Fail,
		FailNoFurtherUpdate,
		FromControl,
		FromDialogToData,
		GetControls,
		GetDataSucceeded,
		GetDialogDataOk,
		Idle,
		Ignored,
		IllegalData,
		ImageChanged,
		InData,
		Inaccessible,
		Initial,
		InputDataIsNull,
		Internal,
		InternalError,
		Invalid,
		InvalidArgument,
		InvalidDataObject,
		InvalidDialogData,
		InvalidInput,
		InvalidParameter,
		InvalidValue,
		LoadDialogOnly,
		Loop,
		LoopProtection,
		Modified,
		NeedUpdateView,
		NoAction,
		NoChange,
		NoChangeForm,
		NoChanges,
		NoChangesDone,
		NoData,
		NoDataSet,
		NoDialogDataUpdated,
		NoError,
		NoErrors,
		NoException,
		NoObject,
		NoProperties,
		NoResult,
		NoSuccess,
		NoSuitableData,
		NoUpdate,
		NoUpdateNeeded,
		NoUpdatePerformed,
		NoUpdating,
		None,
		NotFilled,
		NotSpecified,
		NotSupported,
		NotUpdated,
		Nothing,
		NothingApplied,
		NothingChanged,
		NothingDone,
		NothingUpdate,
		NothingUpdated,
		OK_DataChanged,
		Ok,
		OkUpdateData,
		PageChanged,
		PageDataCorrected,
		PageNotInitialized,
		PageRestart,
		ParamsAssigned,
		ParamsEqual,
		PartOfUpdate,
		PartialUpdate,
		PlacementNeeded,
		PostExecute,
		Processing,
		PropertiesChanged,
		Read,
		Recomputed,
		Reflected,
		RefreshOthers,
		Returned,
		SaveDialogOnly,
		Saved,
		SetDataFailed,
		Settings,
		SettingsChanged,
		SilentError,
		Skipped,
		SkippedPageDependingOnDataType,
		StoppedChanged,
		StoppedNoData,
		StoreDataFromUI,
		SubObjectChanged,
		Succeeded,
		SuccessAndStop,
		SuccessNoFurtherUpdate,
		Successful,
		Synchronized,
		ToDataObject,
		Transferred,
		TransferredDataFromControls,
		TypeMismatch,
		UiData,
		Unchanged,
		Unhandled,
		Unknown,
		UnknownData,
		UnknownError,
		Unmodified,
		Unrecognized,
		Unsuccessful,
		Update,
		UpdateBothForms,
		UpdateControls,
		UpdateDataChanged,
		UpdateDialogData,
		UpdateDialogDataCanceled,
		UpdateDialogDataNotAvailable,
		UpdateDialogDataOK,
		UpdateDone,
		UpdateError,
		UpdateFail,
		UpdateNotNeeded,
		UpdateObject,
		UpdateOk,
		UpdateStructures,
		UpdateSucceed,
		UpdateSuccess,
		UpdateSuccessful,
		UpdateSuppressed,
		UpdatedByData,
		UpdatedControlPanelData,
		UpdatedData,
		UpdatedDataOK,
		UpdatedDialoglData,
		UpdatedOk,
		Updating,
		UpdatingDone,
		UpdatingNotSuccessful,
		User,
		ValidDataWarning,
		ValidationError,
		ValueChanged,
		ValueNotSet,
		ValueSet,
		VisualParamChanged,
		WaitingForCompletion,
		Warning,
		WritePropertiesWarning,
		WrittenToData,
		WrongPageIdentifier,
		YES,
		eNothingChanged,
		eOk_updateModel,
		fireGlobalUpdate,
		incompatibleObject,
		nothing,
		nothingMoreToDo,
		setDone,
		unchanged,
		unknownData,
		updated,
		// 060_Torvolio/src/Brivelin/CyAEC/Elements/Wiring/WirePropertiesPage.cs answers UpdateDialog where its twin
		// 060_Torvolio/src/Torvolio/CaltaRa/Elements/Wiring/WirePropertiesPage.cs answers DialogUpdated, after filling the controls
		UpdateDialog = DialogUpdated,
		// 060_Torvolio/src/Torvolio/CaltaRa/Controls/OpeningConstruction/BarPositionDialog.cs answers UpdatedDialog where its twin
		// 060_Torvolio/src/Brivelin/CyAEC/Controls/OpeningConstruction/BarPositionDialog.cs answers UpdateDialog
		UpdatedDialog = UpdateDialog,
		// 021_Torvolio/src/Torvolio/PlugIns/Quantities/Export/RoomBookDataPage.cs answers Initialized where its twin
		// 021_Torvolio/src/Brivelin/PlugIns/Quantities/Export/RoomBookDataPage.cs answers InControls
		Initialized = InControls,
		// 053_Torvolio/src/Torvolio/PlugIns/Converter/ObjectConvertPage.cs answers Failed for data of another type where its twin
		// 041_Torvolio/src/Brivelin/PlugIns/Converter/ObjectConvertPage.cs answers Error; so do the two RoomBookDataPage.cs of 021
		Error = Failed,
		// 029_TorvolioPlugInsRoofConstruction/src/Openings/RoofWindowRepTopViewPage.cs answers Failed for data of another type where its
		// twin 051_Brivelin/src/Brivelin/PlugIns/ConstructionalParts/Openings/RoofWindowRepTopViewPage.cs answers Failure
		Failure = Failed,
		// 021_Torvolio/src/Torvolio/PlugIns/Quantities/Export/RoomBookDin277Page.cs answers NoProps for data of another type where its
		// twin 021_Torvolio/src/Brivelin/PlugIns/Quantities/Export/RoomBookDin277Page.cs answers Failed
		NoProps = Failed,
		// 021_Torvolio/src/Torvolio/PlugIns/Quantities/Export/RoomBookDataPage.cs answers a re-entered call with Undefined where its
		// twin 021_Torvolio/src/Brivelin/PlugIns/Quantities/Export/RoomBookDataPage.cs answers NoChange
		Undefined = NoChange,
		// 029_TorvolioPlugInsRoofConstruction/src/RoofsideCopyDlg.cs answers NothingToDo where its twin
		// 036_FenviVan/src/MelvaTix/IxreTia/SectionPair/RoofsideCopyDlg.cs answers NoChange
		NothingToDo = NoChange,
		// 021_Torvolio/src/Torvolio/PlugIns/Quantities/Export/RoomBookDataPage.cs answers Success after writing the data where its
		// twin 021_Torvolio/src/Brivelin/PlugIns/Quantities/Export/RoomBookDataPage.cs answers InData
		Success = InData,
		// 060_Torvolio/src/Torvolio/CaltaRa/Elements/Wiring/WirePropertiesPage.cs answers Updated after writing the data where its
		// twin 060_Torvolio/src/Brivelin/CyAEC/Elements/Wiring/WirePropertiesPage.cs answers Redraw
		Updated = Redraw,
		// 029_TorvolioPlugInsRoofConstruction/src/Openings/RoofWindowRepTopViewPage.cs answers a re-entered call with Cancel where its
		// twin 051_Brivelin/src/Brivelin/PlugIns/ConstructionalParts/Openings/RoofWindowRepTopViewPage.cs answers Invalid
		Cancel = Invalid,
	}
}
