namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// How a 2D point (<see cref="BasePoint"/>) is marked: with a cross or with a dot.
	/// </summary>
	public enum PointDrawingType
	{
		CrossMark,
		PointMark,
	}
}
