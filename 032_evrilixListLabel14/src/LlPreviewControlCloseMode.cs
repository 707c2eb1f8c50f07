namespace evrilix.ListLabel14
{
	/// <summary>
	/// What happens to the preview file when the preview control closes it.
	/// </summary>
	public enum LlPreviewControlCloseMode
	{
		KeepFile,
		DeleteFile
	}
}
