namespace Torvolio.CaltaRa.Elements.Wall
{
	/// <summary>
	/// Side a wall is placed toward; Cursor follows the pointer position.
	/// </summary>
	public enum InsertionDirection
	{
		OutSide,
		Inside,
		Cursor
	}
}
