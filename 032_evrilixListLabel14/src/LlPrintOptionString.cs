namespace evrilix.ListLabel14
{
	/// <summary>
	/// String options of a running print job.
	/// </summary>
	public enum LlPrintOptionString
	{
		Export,
		IssueRanges,
		PrintDestinationFileName
	}
}
