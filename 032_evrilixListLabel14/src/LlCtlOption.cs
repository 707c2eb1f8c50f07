namespace evrilix.ListLabel14
{
	/// <summary>
	/// Options of control support in dialogs. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlCtlOption
	{

	}
}
