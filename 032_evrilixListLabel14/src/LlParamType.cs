namespace evrilix.ListLabel14
{
	/// <summary>
	/// Type of a designer function parameter or result, in the order of the type names the function shows.
	/// </summary>
	public enum LlParamType
	{
		All,
		Double,
		Date,
		String,
		Bool,
		Drawing,
		Barcode
	}
}
