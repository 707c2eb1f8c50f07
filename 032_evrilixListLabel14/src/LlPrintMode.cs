namespace evrilix.ListLabel14
{
	/// <summary>
	/// Output destination of a print job.
	/// </summary>
	public enum LlPrintMode
	{
		Preview,
		Export,
		PreviewControl
	}
}
