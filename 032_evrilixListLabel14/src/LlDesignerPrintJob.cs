namespace evrilix.ListLabel14
{
	/// <summary>
	/// Task the designer asks of a print job run for its preview or export.
	/// </summary>
	public enum LlDesignerPrintJob
	{
		StartPreview,
		StartExport,
		AbortPreview,
		AbortExport,
		FinalizePreview,
		FinalizeExport,
		GetPreviewJobState,
		GetExportJobState
	}
}
