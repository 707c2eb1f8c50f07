namespace evrilix.ListLabel14
{
	/// <summary>
	/// Kind of progress box shown while printing.
	/// </summary>
	public enum LlBoxType
	{
		StandardAbort,
		Normalwait,
		None,
		EmptyWait
	}
}
