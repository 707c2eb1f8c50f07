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
	}
}
