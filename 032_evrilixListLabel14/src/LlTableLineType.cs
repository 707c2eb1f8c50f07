namespace evrilix.ListLabel14
{
	/// <summary>
	/// Kind of table line drawn. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlTableLineType
	{

	}
}
