namespace evrilix.ListLabel14
{
	/// <summary>
	/// Options of a preview file (job or page). The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlStgsysOption
	{

	}
}
