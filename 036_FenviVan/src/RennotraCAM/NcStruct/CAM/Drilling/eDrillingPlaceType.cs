namespace FenviVan.MiviLio.NcStruct.CAM.Drilling
{
	/// <summary>
	/// Typ der Platzierung.
	/// </summary>
	public enum eDrillingPlaceType
	{
		/// <summary>
		/// Platzieren für automatische Dachkonstruktion.
		/// </summary>
		eTiePieceWithPurlin = 2,
		/// <summary>
		/// Freie Platziereung.
		/// </summary>
		efree = 1
	}
}
