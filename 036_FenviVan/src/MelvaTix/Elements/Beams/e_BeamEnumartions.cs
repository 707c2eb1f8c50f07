namespace FenviVan.MelvaTix.Elements.Beams
{
	using System;

	/// <summary>
	/// Enumartion: Art des Balkenschnitts
	/// </summary>
	public enum eBeamCutType
	{
		/// <summary>
		/// Cut across the beam or along it.
		/// </summary>
		CutBeam,
		CutAlongBeam,
		TrimCut
	}

	/// <summary>
	/// Enumartion: Zeichnungsarten der Balken
	/// </summary>
	public enum eBeamDrawingType
	{
		eBaseNcBeam,
		eBeamAngleValley,
		eBeamPurlin,
		eBeamRafter,
		eBeamTiePiece,
		eBeamTrimmerJoint,
		eBeamValleyBoard,
		eBaseSteelGirder,
		ePanelElement,
		eBeamDoubleRafter
	}

	/// <summary>
	/// Enumartion: Art der Positionierung
	/// </summary>
	public enum eBeamPositionType
	{
		eTimberPartsList,
		eTimberJoineryMachineList,
		eTimberHandCutDescriptionList
	}

	/// <summary>
	/// Flags für die Balkenansicht
	/// </summary>
	[Flags]
	public enum eBeamViewType
	{
		/// <summary>
		/// Bit flags that can be combined.
		/// </summary>
		noDetailSolid = 1,
		systemAxis = 2,
		placeAxis = 4
	}

	/// <summary>
	/// Custom tasks: change the support height or the ground distance.
	/// </summary>
	public enum eCustomTask
	{
		eChangeSuppHeight,
		eChangeGroundDis
	}

	/// <summary>
	/// Enumartion: Art der Teilung
	/// </summary>
	public enum eDivideType
	{
		/// <summary>
		/// Division with variable or fixed spacing between the parts.
		/// </summary>
		between_variable,
		between_invariable,
		/// <summary>The beam area divide page (037 RoofConsEx/Pages/BeamAreaDividePage.cs) shows tab 0 for a ParamDivideInvariable divider and tab 1 otherwise ("Tab 0 is the invariable divider and tab 1 the variable one"), and switches tab 0 to Invariable, tab 1 to VarFree.</summary>
		Invariable = between_invariable,
		VarFree = between_variable,
		/// <summary>The kind the start wizard's special cladding data (057 SpecialCladdingData.cs) makes its beam division with; the divide properties make a divider for the two between kinds only.</summary>
		NumberFormula = 2
	}

	/// <summary>
	/// Kind of NC beam.
	/// </summary>
	public enum eNcBeamTypes
	{
		FreeTimber,
		RoofBattens,
		/// <summary>
		/// Any other NC beam (e.g. the coupling purlins of a solar plant).
		/// </summary>
		generic,
		raft
	}

	/// <summary>
	/// Enumartion: Teile eines Balkens
	/// </summary>
	public enum eParts
	{
		Start,
		Middle,
		End,
		/// <summary>Named by the beam area divide page (037 RoofConsEx/Pages/BeamAreaDividePage.cs); each has its own value.</summary>
		Pa,
		Pe,
		Pm
	}

	/// <summary>
	/// Enumartion: Lage des Wechsels
	/// </summary>
	public enum eTrimmerLocation
	{
		/// <summary>
		/// The first value marks a location not yet known.
		/// </summary>
		unknow,
		left,
		right,
		top,
		bottom
	}
}
