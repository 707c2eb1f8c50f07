namespace evrilix.ListLabel14
{
	/// <summary>
	/// Look of the engine's dialogs.
	/// </summary>
	public enum LlDialogMode
	{
		Office2003,
		Office2007
	}
}
