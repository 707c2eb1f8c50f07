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
		TiePiece
	}
}
