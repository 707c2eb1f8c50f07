namespace evrilix.ListLabel14
{
	/// <summary>
	/// Debug output switches of the engine.
	/// </summary>
	[System.Flags]
	public enum LlDebug
	{
		Disabled = 0,
		Enabled = 1,
		LogToFile = 2
	}
}
