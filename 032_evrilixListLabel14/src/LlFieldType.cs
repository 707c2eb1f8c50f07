namespace evrilix.ListLabel14
{
	/// <summary>
	/// Data type of a variable or field as the engine knows it.
	/// </summary>
	public enum LlFieldType
	{
		Unknown,
		Text,
		Numeric,
		Date,
		Boolean,
		Barcode,
		Drawing,
		Drawing_UserObject,
		Drawing_UserObject_Dialog
	}
}
