namespace evrilix.ListLabel14
{
	/// <summary>
	/// Which page's printer a printer file entry describes.
	/// </summary>
	public enum LlPrinterIndex
	{
		AllPages
	}
}
