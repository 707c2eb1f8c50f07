namespace FenviVan.MelvaTix.IxreTia
{
	/// <summary>
	/// Enumartion: Richtung Verschiebepunkt
	/// </summary>
	public enum eDirectionLineRefPoint
	{
		/// <summary>
		/// Bezugspunkt ist Schnittpunkt zum vorherigen Knick
		/// </summary>
		ePrevCreaseIntersectPoint,
		/// <summary>
		/// Bezugspunkt ist Wandpunkt
		/// </summary>
		eWallPoint,
		/// <summary>
		/// Bezugspunkt ist Traufpunkt
		/// </summary>
		eEavePoint
	}

	/// <summary>
	/// Enumartion: Verschiebepunkt Firsthöhen: AdjustSectionDialogFrm
	/// </summary>
	public enum eRidgeHeightAdjustPoint
	{
		/// <summary>
		/// Traufe bleibt stehen; Firsthöhe ändern
		/// </summary>
		eAdjustAtEave,
		/// <summary>
		/// UP bleibt stehen; Firsthöhe ändern
		/// </summary>
		eAdjustAtInferiorPurlin,
		/// <summary>
		/// Dachdeckungshöhe über ... bleibt stehen; Firsthöhe ändern
		/// </summary>
		eAdjustAtHeightAboutWall,
		/// <summary>
		/// First bleibt stehen; Stützenlänge ändern
		/// </summary>
		eChangeSupportHeight,
		/// <summary>
		/// First bleibt stehen; MP-Abstand ändern
		/// </summary>
		eAdjustAtCentrePurlin
	}

	/// <summary>
	/// Enumartion: Verschiebepunkt MP-Abstand: AdjustSectionDialogFrm
	/// </summary>
	public enum eCentrePurGroundDisAdjustPoint
	{
		/// <summary>
		/// First bleibt stehen
		/// </summary>
		eAdjustAtRidge,
		/// <summary>
		/// UP bleibt stehen
		/// </summary>
		eAdjustAtInferiorPurlin,
		/// <summary>
		/// Dachdeckungshöhe über ... bleibt stehen
		/// </summary>
		eAdjustAtHeightAboutWall,
		/// <summary>
		/// Traufe bleibt stehen
		/// </summary>
		eAdjustAtEave,
		/// <summary>
		/// First-Pfetten bleiben stehen
		/// </summary>
		eAdjustAtRidgePurlin,
		/// <summary>
		/// MP-Höhe bleibt stehen - Stützenlänge ändern -öber First-Pfette
		/// </summary>
		eSuppHeightVariable
	}

	/// <summary>
	/// Enumartion: Verschiebepunkt Stützenlänge: AdjustSectionDialogFrm
	/// </summary>
	public enum eCentrePurSuppHeightAdjustPoint
	{
		/// <summary>
		/// First bleibt stehen
		/// </summary>
		eAdjustAtRidge,
		/// <summary>
		/// UP bleibt stehen
		/// </summary>
		eAdjustAtInferiorPurlin,
		/// <summary>
		/// Dachdeckungshöhe über ... bleibt stehen
		/// </summary>
		eAdjustAtHeightAboutWall,
		/// <summary>
		/// Traufe bleibt stehen
		/// </summary>
		eAdjustAtEave,
		/// <summary>
		/// First-Pfette bleibt stehen
		/// </summary>
		eAdjustAtRidgePurlin,
		/// <summary>
		/// Stützenlänge bleibt stehen - MP-Abstand ändern
		/// </summary>
		eGroundDistanceVariable
	}

	/// <summary>
	/// Enumartion: Verschiebepunkt Traufhöhe: AdjustSectionDialogFrm
	/// </summary>
	public enum eEavesHeightAdjustPoint
	{
		/// <summary>
		/// First bleibt stehen
		/// </summary>
		eAdjustAtRidge,
		/// <summary>
		/// UP bleibt stehen
		/// </summary>
		eAdjustAtInferiorPurlin,
		/// <summary>
		/// Dachdeckungshöhe über ... bleibt stehen
		/// </summary>
		eAdjustAtHeightAboutWall,
		/// <summary>
		/// Adjusts the eave height by changing the support height.
		/// </summary>
		eChangeSupportHeight,
		/// <summary>
		/// Zeh bleibt stehen
		/// </summary>
		eChangeProjection
	}

	/// <summary>
	/// Enumartion: Verschiebepunkt Saette: AdjustSectionDialogFrm
	/// </summary>
	public enum eRotationPoint
	{
		/// <summary>
		/// Traufe
		/// </summary>
		eEave, 
		/// <summary>
		/// UP
		/// </summary>
		eInferiorPurlin,
		/// <summary>
		/// Dachüberstand
		/// </summary>
		eRoofOutSide,
		/// <summary>
		/// MP
		/// </summary>
		eCentrePurlin,
		/// <summary>
		/// First-Pfette
		/// </summary>
		eRidgePurlin,
		/// <summary>
		/// First
		/// </summary>
		eRidge
	}

	/// <summary>
	/// Lage der Latten im Bezug auf die Direktorachse
	/// </summary>
	public enum eLathLocation
	{
		/// <summary>
		/// Latten liegen Plattgelegt auf der Sparerenachse.
		/// </summary>
		eFlat,
		/// <summary>
		/// Latten stehen im Spererenquerschnitt auf der Sparerenachse.
		/// </summary>
		eOnEdge,
		/// <summary>Named by the battens form (037 RoofConsEx/RoofProfile/RoofBattensForm.cs); each has its own value.</summary>
		Outside,
		Inside
	}

	/// <summary>
	/// Side of the section view.
	/// </summary>
	public enum eSectionType
	{
		eLeft,
		eRight,
		Left,
		Right
	}

	/// <summary>
	/// How a hall purlin is arranged.
	/// </summary>
	public enum eHallPurlinTyp
	{
		coupling,
		aligning,
		between
	}

	/// <summary>
	/// Kind of tie piece: collar beam or ridge strap.
	/// </summary>
	public enum eTiePieceType
	{
		eCollarBeam, 
		eRidgeStraps
	}

	/// <summary>
	/// Where the tie piece sits relative to the beams it joins.
	/// </summary>
	public enum eTiePieceLocation
	{
		eBelow,
		eAbove,
		eBetween,
		eFree,
		/// <summary>Locations the crease pieces and section pair name; each has its own value.</summary>
		eDefault,
		eOnRafter,
		eBesideRafter,
		/// <summary>eAbove and eDefault: the roof profile preview (037 RoofConsEx/RoofProfile/Preview/ProfileDrawManager.cs) clips the ridge strap and the tie pieces to the purlin for BeforePurlin or InterIfFound where its copy, 036 IxreTia/SectionPair/SectionPairCalculator.cs, tests eAbove or eDefault.</summary>
		BeforePurlin = eAbove,
		InterIfFound = eDefault
	}

	/// <summary>
	/// Which side the tie piece is placed on, or both.
	/// </summary>
	public enum eTiePieceAlignment
	{
		eLeft,
		eRight,
		eMiddle,
		eDoubleSided
	}

	/// <summary>
	/// Shape of the eaves cut.
	/// </summary>
	public enum eEavesType
	{
		eParallel,
		eVertikal,
		eVertikalTop,
		/// <summary>The battens form (037 RoofConsEx/RoofProfile/RoofBattensForm.cs) casts its eaves type combo index to eEavesType and back; FillEavesTypes adds the items Parallel, Vertical, VerticalTop in that order.</summary>
		Parallel = eParallel,
		Vertical = eVertikal,
		VerticalTop = eVertikalTop
	}

	/// <summary>
	/// Zu was für einer Geometrie gehört eine fertigstellung
	/// </summary>
	internal enum eFinishRoofSurfaceTyp
	{
		/// <summary>
		/// The kind of geometry a finish belongs to.
		/// </summary>
		claddingArea,
		outsideArea,
		livingArea
	}

}
