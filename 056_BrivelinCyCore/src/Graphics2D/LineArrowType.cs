namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// At which ends a 2D line (<see cref="Line2DProperties"/>) gets an arrow head.
	/// </summary>
	public enum LineArrowType
	{
		NoArrow,
		ArrowAtStart,
		ArrowAtEnd,
		ArrowAtBoth,
	}
}
