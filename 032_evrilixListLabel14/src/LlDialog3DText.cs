namespace evrilix.ListLabel14
{
	/// <summary>
	/// Text style of the engine's dialogs.
	/// </summary>
	public enum LlDialog3DText
	{
		Texts_2D
	}
}
