namespace Torvolio.CaltaRa.Elements.Wall
{
	/// <summary>
	/// Where along a wall an intersection falls.
	/// </summary>
	public enum IntersectionLocation
	{
		None,
		Beginning,
		End,
		Between,
		// The callers name these; each has its own value.
		Finish, Inside, PointP1, PointP2, Start, w1_w2, w2_w1,
	}
}
