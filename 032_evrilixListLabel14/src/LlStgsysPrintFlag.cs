namespace evrilix.ListLabel14
{
	/// <summary>
	/// Flags for printing a preview file. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlStgsysPrintFlag
	{

	}
}
