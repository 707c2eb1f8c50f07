namespace evrilix.ListLabel14
{
	/// <summary>
	/// Type of a project object drawn. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlObjectType
	{

	}
}
