namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Whether a wall area is measured at the contact face or over the surface.
	/// </summary>
	public enum WallAreaType
	{
		ContactArea,
		SurfaceArea,
		// The callers name these; each has its own value.
		ContactAreaWithRoom,
		// 021 Quantities/QuantitiesVisualizerProperties.cs builds a wall's and a strip foundation's two area kinds
		// from these; their Visibilities/*Visibility.cs take only ContactAreaWithRoom (kind 0) and SurfaceArea (kind 1).
		Loadbearing = ContactAreaWithRoom, NotLoadbearing = SurfaceArea,
	}
}
