namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Center is the default value 0.
	/// </summary>
	public enum eStairSide
	{
		Center,
		Left,
		Right,
		// named by the ACP loader
		OnPerpendicular,
		// The callers name these; each has its own value.
		MIDDLE, NONE, RIGHT,
	}
}
