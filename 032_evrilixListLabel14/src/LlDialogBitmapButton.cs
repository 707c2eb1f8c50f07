namespace evrilix.ListLabel14
{
	/// <summary>
	/// Whether dialog buttons carry bitmaps.
	/// </summary>
	public enum LlDialogBitmapButton
	{
		Without_Bitmaps
	}
}
