namespace evrilix.ListLabel14
{
	/// <summary>
	/// Kind of engine extension.
	/// </summary>
	public enum LlExtensionType
	{
		Export
	}
}
