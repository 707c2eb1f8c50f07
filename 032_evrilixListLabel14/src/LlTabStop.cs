namespace evrilix.ListLabel14
{
	/// <summary>
	/// Handling of tab stops in texts.
	/// </summary>
	public enum LlTabStop
	{
		Delete
	}
}
