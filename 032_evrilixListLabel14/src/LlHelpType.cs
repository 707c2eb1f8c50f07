namespace evrilix.ListLabel14
{
	/// <summary>
	/// Kind of help requested by the designer. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlHelpType
	{

	}
}
