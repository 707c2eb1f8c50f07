namespace FenviVan.MelvaTix.Elements.FlatRoof
{
	/// <summary>
	/// Berechnungsverfahren der Windzonen
	/// </summary>
	public enum eWindZoneCalcMethod
	{
		/// <summary>
		/// Values start at 1, so the default value 0 is not a valid method.
		/// </summary>
		eDIN1055 = 1,
		eRuscheweyhSolar = 2
	}
}
