namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Barcode kinds. The values carry an offset of 0x40000000 that the DOM leaves out; the wrapper names no member.
	/// </summary>
	public enum LlBarcodeType
	{

	}
}
