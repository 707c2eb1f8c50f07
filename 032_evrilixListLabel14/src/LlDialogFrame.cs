namespace evrilix.ListLabel14
{
	/// <summary>
	/// Frame style of the engine's dialogs.
	/// </summary>
	public enum LlDialogFrame
	{
		Standard
	}
}
