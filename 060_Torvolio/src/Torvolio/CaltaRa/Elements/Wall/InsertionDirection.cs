namespace Torvolio.CaltaRa.Elements.Wall
{
	/// <summary>
	/// Side a wall is placed toward; Cursor follows the pointer position.
	/// </summary>
	public enum InsertionDirection
	{
		OutSide,
		Inside,
		Cursor,
		// named by the door and window tools, each its own
		Along,
		Nearest,
		right,
		// The callers name these; each has its own value.
		BothSides, Outside,
	}
}
