namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// The kinds of measure: one distance, chains of distances (automatic or picked), heights and cumulative chains;
	/// the last ones are the chains of a multi measure (<see cref="BMeasureMulti"/>).
	/// </summary>
	public enum MeasureType
	{
		Single,
		MultiAuto,
		MultiNPoints,
		Height1,
		Height2,
		CumulativeAuto,
		CumulativeNPoints,
		/// <summary>A chain through given points.</summary>
		Linear,
		/// <summary>The sub type of the properties of the multi measures of walls (8, the list the plug-in registers them in).</summary>
		LinearMultiAEC = 8,
		/// <summary>The chain of a multi measure along x: the ends of the measured lines.</summary>
		XCoord,
		/// <summary>The chain of a multi measure along y.</summary>
		YCoord,
		/// <summary>The chain of a multi measure across the wall thicknesses.</summary>
		Thickness,
		// named by the previews of 036 (View2DPreviewCrtl) and 037 (RoofBattensForm) for the properties of their measures
		Distance,
		Height,
		Length,
		// named by 036 View2DPreviewCrtl for the angle measure of its four given points
		Angle,
	}
}
