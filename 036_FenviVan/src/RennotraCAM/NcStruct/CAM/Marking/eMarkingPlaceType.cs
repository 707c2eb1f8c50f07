namespace FenviVan.MiviLio.NcStruct.CAM.Marking
{
	/// <summary>
	/// Typ der Platzierung.
	/// </summary>
	public enum eMarkingPlaceType
	{
		/// <summary>
		/// Noch keinen Typ gewählt.
					/// </summary>
		eNull,
		/// <summary>
		/// Speziell für Kehlelementen.
		/// </summary>
		ePurlinOnTiepiece
	}
}
