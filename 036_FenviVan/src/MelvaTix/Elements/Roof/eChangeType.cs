namespace FenviVan.MelvaTix.Elements.Roof
{
	/// <summary>
	/// Enumartion: Flags für CtrlGeometryChanged
	/// </summary>
	public enum eChangeType
	{
		/// <summary>
		/// Which value of the geometry was changed.
		/// </summary>
		Overhang,
		TileRowCount,
		FirstLathDist
	}
}
