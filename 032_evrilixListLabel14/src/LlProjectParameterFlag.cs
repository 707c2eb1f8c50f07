namespace evrilix.ListLabel14
{
	/// <summary>
	/// Kind of a project parameter. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlProjectParameterFlag
	{

	}
}
