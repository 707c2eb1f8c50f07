namespace Torvolio.CaltaRa
{
	/// <summary>
	/// The kinds of cross section a bar, pole, handrail or path profile can have: a rectangle or a
	/// circle of the given width and height, a free 2D profile, or a 3D object read from a file
	/// (the choices the profile control offers).
	/// </summary>
	public enum ProfileType
	{
		Rect,
		Circle,
		Profile2,
		Object3D,
		// The callers name these; each has its own value.
		Bar, Basic, Circular, Complex, CustomProfile, Default, Ellipse, Elliptic, Extruded, File, FromObjectFile, Hexagonal, Image, Load, Normal, Object, Polygon, Rectangle, Rectangular, Rotated,
	}
}
