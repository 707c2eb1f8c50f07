namespace evrilix.ListLabel14
{
	/// <summary>
	/// Content of an RTF object as read back.
	/// </summary>
	public enum LlRTFContentMode
	{
		TextOnly
	}
}
