namespace evrilix.ListLabel14
{
	/// <summary>
	/// Expression mode of the designer.
	/// </summary>
	public enum LlNewExpressions
	{
		Formula
	}
}
