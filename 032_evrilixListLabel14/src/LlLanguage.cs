namespace evrilix.ListLabel14
{
	/// <summary>
	/// Language of the engine's dialogs. Default (-1) lets the engine choose; LlJobOpen retries with every value when a language is missing.
	/// </summary>
	public enum LlLanguage
	{
		Default = -1,
		German,
		English,
		French
	}
}
