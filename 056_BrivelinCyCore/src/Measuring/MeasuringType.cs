namespace Torvolio.CyCore.Measuring
{
	/// <summary>
	/// What the measuring tool measures: a distance, a point's distance from a line, a polygon's length and area, an angle.
	/// </summary>
	public enum MeasuringType
	{
		Distance,
		LinePoint,
		Polygon,
		Angle,
	}
}
