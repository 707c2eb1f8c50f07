namespace evrilix.ListLabel14
{
	/// <summary>
	/// Numeric options of a running print job.
	/// </summary>
	public enum LlPrintOption
	{
		Copies,
		Dialog_OnlyPrinterCopies,
		StartPage,
		Dialog_Destination,
		Copies_Supported,
		PageIndex,
		LastPage
	}
}
