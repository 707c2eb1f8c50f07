namespace FenviVan.MelvaTix.Elements.BeamTools
{
	/// <summary>
	/// Enumartion der Einfügepunkte - horizontal
	/// </summary>
	public enum ePlacePosTyp
	{
		/// <summary>
		/// Horizontal insert point.
		/// </summary>
		left,
		center,
		right 
	}

	/// <summary>
	/// Enumartion der Einfügepunkte - vertikal
	/// </summary>
	public enum ePlacePosHeightTyp
	{
		/// <summary>
		/// Vertical insert point.
		/// </summary>
		top,
		center,
		bottom
	}
}
