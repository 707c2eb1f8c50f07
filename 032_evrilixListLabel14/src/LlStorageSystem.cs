namespace evrilix.ListLabel14
{
	/// <summary>
	/// Storage format of preview files.
	/// </summary>
	public enum LlStorageSystem
	{
		SingleFile
	}
}
