namespace evrilix.ListLabel14
{
	/// <summary>
	/// Who colours table lines.
	/// </summary>
	public enum LlTableColoring
	{
		ListLabel
	}
}
