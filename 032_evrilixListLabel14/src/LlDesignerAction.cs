namespace evrilix.ListLabel14
{
	/// <summary>
	/// Designer actions that can be prohibited. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlDesignerAction
	{

	}
}
