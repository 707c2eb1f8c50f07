namespace FenviVan.MiviLio.NcStruct.CAM.Birdmouths
{
	/// <summary>
	/// Typ der Platzierung.
	/// </summary>
	public enum eBirdmouthPlaceType
	{
		/// <summary>
		/// Eingabe nach Abfrage der Gegenelemente.
		/// </summary>
		eAutomatic,
		/// <summary>
		/// Speziell für Kehlelementen.
		/// </summary>
		eHipValleyRafterToPurlin,
		/// <summary>
		/// Eingabe durch Picken der Gegenflächen.
		/// </summary>
		eSupportingPlanes
	}
}
