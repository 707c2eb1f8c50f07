namespace evrilix.ListLabel14
{
	/// <summary>
	/// State of a preview control toolbar button. The control answers the engine with the value minus one.
	/// </summary>
	public enum LlButtonState
	{
		Default = 1
	}
}
