namespace evrilix.ListLabel14
{
	/// <summary>
	/// String job options (LlSetOptionString / LlGetOptionString).
	/// </summary>
	public enum LlOptionString
	{
		LogFilePath,
		PreviewFileName,
		LicensingInfo,
		ProjectPassword,
		LLXPathList
	}
}
