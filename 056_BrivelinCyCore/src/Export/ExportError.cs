namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// The outcome of putting out a report.
	/// </summary>
	public enum ExportError
	{
		None,
		NoData,
		UserAborted,
		AppError,
		PrintErrorExportFile,
		PrintErrorUnKnown,
		// the outcomes the report writers of the plug-ins name, each its own
		Abort,
		CancelByUser,
		CannotCreateFile,
		ExportFileNotExisting,
		ExportFileNotSet,
		FILE_NOT_AVAILABLE,
		IllegalArgument,
		InvalidData,
		InvalidProperties,
		NoEnvironment,
		NothingToExport,
		NULL_REPORT,
		OwnerNotPresent,
		UnknownType,
	}
}
