namespace FenviVan.MelvaTix.Elements.Roof
{
	/// <summary>
	/// Enumartion: welcher Typ soll ausgeschnitten werden?
	/// </summary>
	public enum eReplacementTypes
	{
		/// <summary>
		/// Element type that gets cut out.
		/// </summary>
		RoofWindow,   
		Rafter,
		TiePiece,
		// The default value of a replacement (RoofWindow, the first): 036_FenviVan/src/MelvaTix/Elements/Beams/BeamTrimmerJoint.cs:364
		// calls Simple "the default value before the tie piece is marked from the surface".
		Simple = RoofWindow
	}
}
