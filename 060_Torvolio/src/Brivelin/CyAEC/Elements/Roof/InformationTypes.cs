namespace Brivelin.CyAEC.Elements.Roof
{
	/// <summary>
	/// Lengths that can be measured on a roof.
	/// </summary>
	public enum RoofLengthType
	{
		/// <summary>
		/// Distance eaves. Defined without clipping.
		/// </summary>
		EavesLength,
		/// <summary>
		/// Distance ridges. Defined without clipping.
		/// </summary>
		RidgeLength,
		/// <summary>
		/// Distance verges. Defined without clipping.
		/// </summary>
		VergeLength,
		/// <summary>
		/// Sum of angle lengths. Defined from eave to vergeline.
		/// </summary>
		AngleLength,
		/// <summary>
		/// Sum of valley lengths. Defined from eave to eave.
		/// </summary>
		ValleyLength
	}

	/// <summary>
	/// Types of material that can cover a roof.
	/// </summary>
	public enum RoofCladdingType
	{
		Tile,
		CrownTile,
		Slat,
		StandingSeam,
		CorrugatedSheet,
		Trapeze
	}

	public enum RoofAreaType
	{
		/// <summary>
		/// Area between roof edges (gable wall top edge etc.) and gable walls
		/// </summary>
		RoofCladdingArea
    }

    /// <summary>
    /// Types of roof axis that mounting can refer to; the lowercase names are part of the public
    /// API.
    /// </summary>
    public enum eRoofCreaseAxisType
    {
        rafter,
        battens,
        couplingPurlin,
        trapezProfile,
        couplingPurlinDivideAxis
    }
}
