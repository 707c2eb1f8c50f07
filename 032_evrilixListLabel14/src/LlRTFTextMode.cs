namespace evrilix.ListLabel14
{
	/// <summary>
	/// Text format of an RTF object as read back.
	/// </summary>
	public enum LlRTFTextMode
	{
		Plain
	}
}
