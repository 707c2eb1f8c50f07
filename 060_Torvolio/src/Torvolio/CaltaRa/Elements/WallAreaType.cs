namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Whether a wall area is measured at the contact face or over the surface.
	/// </summary>
	public enum WallAreaType
	{
		ContactArea,
		SurfaceArea,
		// The first commit's callers name these; each has its own value.
		ContactAreaWithRoom, Loadbearing, NotLoadbearing,
	}
}
