namespace evrilix.ListLabel14
{
	/// <summary>
	/// Result type of a parsed expression. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlExprType
	{

	}
}
