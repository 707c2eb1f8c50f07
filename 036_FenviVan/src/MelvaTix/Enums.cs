namespace FenviVan.MelvaTix
{
	/// <summary>
	/// Enumartion für die Texte einer Blattvorlage
	/// </summary>
	public enum eTextLocation
	{
		/// <summary>
		/// Nine positions in three rows, top to bottom, each left to right.
		/// </summary>
		eTopLeft,
		eTopCenter,
		eTopRight,

		eCenterLeft,
		eCenterCenter,
		eCenterRight,

		eBottomLeft,
		eBottomCenter,
		eBottomRight
	}


	/// <summary>
	/// Erweiterte Parameter für den AEC Event
	/// </summary>
	public enum eAECEventArgsDescription
	{
		/// <summary>
		/// Tells which request an AEC event carries, so the handler can answer the matching query.
		/// </summary>
		eNothing,
		eBeforeConstructGeometrie,
		eAddCustomTask,
		eInsertedRep2D,
		eRoofStyleCncJointsAutomatic,
		/// <summary>
		/// Prüft ob das RennotraCarpentryAddIn Plugin existiert
		/// </summary>
		eCheckRennotraCarpentryPlugInExist,
		/// <summary>
		/// Abfrage ob Outputliste angezeigt werden kann
		/// </summary>
		eTimberListOutputSelection,
		/// <summary>
		/// Abfrage für Outputliste, ZVR 
		/// </summary>
		eMachineListOutputSelection,
		/// <summary>
		/// holt die aktuelle PostionsNummer
		/// </summary>
		eGetCurrentPositionNumber,
		/// <summary>
		/// liefert die benötigten Details ob ein Objekt sich verändert hat
		/// </summary>
		eGetTimberDetailsRestrict,
		/// <summary>
		/// liefert den Parameter um wände ein oder auszuklinken
		/// </summary>
		eGetIgnoreWallClipping,
		/// <summary>
		/// Prüft Baustile
		/// </summary>
		eCheckObjectType,
		/// <summary>
		/// Prüft Baustile ob man Positionsnummern berücksichtigen muss
		/// </summary>
		eCheckObjectForPosNumbers,
		/// <summary>
		/// Prüft ob dachEditor und Roofeditor Output existiert
		/// </summary>
		eCheckRoofeditorPlugInExist,
		/// <summary>
		/// Ruft die Berechnung von ExBase auf
		/// </summary>
		eRoofExCreateRoofStructureTimbers,
		/// <summary>
		/// A listener supplies the line style of a bar's top section.
		/// </summary>
		ProvideTopSectionLinestyle,
		// named by the ACP loader
		Unknown,
		// named by the roof construction, the roof extension and the start wizard
		AECINSERTED,
		AECREBARPROMPTALLOWED,
		ChangingProjection,
		CheckRoofConsExPlugin,
		NoDescription,
		ObjectCreated,
		READ_FLOOR_TO_FLOOR_VALUE,
		eAECEventArgsDescription_DontUpdateFrame,
		eProperties,
	
	}
}
