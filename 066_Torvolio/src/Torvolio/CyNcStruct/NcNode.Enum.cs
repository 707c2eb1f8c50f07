using System;

namespace Torvolio.CyNcStruct
{
	/// <summary>
	/// side
	/// </summary>
	public enum eRefPageTyp
	{
		/// <summary>(-1) unknown</summary>
		eNULL		= -1, 
		/// <summary>(0) center</summary>
		eCenter		= 0, 
		/// <summary>(1) left</summary>
		eLeft		= 1, 
		/// <summary>(2) bottom</summary>
		eBottom		= 2, 
		/// <summary>(3) right</summary>
		eRight		= 3, 
		/// <summary>(4) top</summary>
		eTop		= 4, 
		/// <summary>(5) front</summary>
		eFront		= 5, 
		/// <summary>(6) back</summary>
		eBack		= 6,
		/// <summary>Pages the beam page, panels, CAM parameters and roof bill of quantities name; each has its own value.</summary>
		eLoc_Pkt	= 7,
		ePageZ		= 8,
		ePage4Side	= 9,
		Front		= 10,
		Cross		= 11,
		none		= 12,
		/// <summary>Pages the beam, roof, bar and CAM classes name; each has its own value.</summary>
		Auto		= 13,
		Begin		= 14,
		None		= 15,
		BahnLast	= 16,
		BahnFirst	= 17,
		END			= 18,
		RIGHT		= 19,
		LEFT		= 20,
		START		= 21,
		UNKNOWN		= 22,
		Top			= 23,
		LOWER_EDGE	= 24,
		Rib			= 25,
		eBeam		= 26,
		eYZ			= 27,
		CrossCut	= 28,
		WorkingPlan	= 29,
		left		= 30,
		center		= 31,
		ePT_NCR_BP	= 32,
		ePT_NCR_ML	= 33,
		TopLeftBack	= 34,
		NC_PAGE_XY	= 35,
		NC_PAGE_XZ	= 36,
		/// <summary>The bottom page: the house lap joints (036 MiviLio/NcStruct/CAM/HouseLapJoints/ParaBeamEndLap.cs) copy their default BOTTOM page with "//bottum referenced construction element".</summary>
		BOTTOM		= eBottom
	}

	/// <summary>
	/// Positioning of the beam relative to its alignment axis
	/// </summary>
	public enum eAxisPosture
	{
		/// <summary>(0) middle</summary>
		eCenter =0,
		/// <summary>(1) top left</summary>
		eTopLeft=1,
		/// <summary>(2) top middle</summary>
		eTopMiddle=2,
		/// <summary>(3) top right</summary>
		eTopRight=3,
		/// <summary>(4) bottom left</summary>
		eBottomLeft=4,
		/// <summary>(5) bottom middle</summary>
		eBottomMiddle=5,
		/// <summary>(6) bottom right</summary>
		eBottomRight=6,
		/// <summary>(7) left middle</summary>
		eLeftMiddle=7,
		/// <summary>(8) Right midlle</summary>
		eRightMiddle=8,
		/// <summary>(9) named by the steel girder tool; its own value</summary>
		calcLine=9,
		/// <summary>Postures the beam, bar, roof structure and cornice classes name; each has its own value.</summary>
		EndHead3=10,
		CENTER=11,
		PositivX=12,
		eVertical=13,
		Height=14,
		ePosOben=15,
		eUPosture=16,
		TopCenter=18,
		Horizontale=19,
		WE=20,
		eAP_XPY=21,
		Center=22,
		POSTURE_RECT=23,
		POSTURE_CIRCULAR=24,
		POSTURE_PLATE_3_FF=25,
		eYHorizEdge=26,
		eXHorizEdge=27,
		eZHorizEdge=28,
		eXHorizEdgeInv=29,
		eYHorizEdgeInv=30,
		/// <summary>eZHorizEdge: the roof structure's replacement beam is made with Vertical in 036 MelvaTix/IxreTia/RoofStaticalStructure.RoofSides.cs (MakeNcNode) and with eZHorizEdge in its copy in 060 ad/B.cs (CreateReplacementBeam).</summary>
		Vertical=eZHorizEdge,
		/// <summary>eZHorizEdge: the rafters are made with VERTICAL_SIDE in 036 MelvaTix/IxreTia/RoofStaticalStructure.PurlinsAndRafterNodes.cs and with eZHorizEdge in the same code of 060 ad/B.cs (both typed 10006).</summary>
		VERTICAL_SIDE=eZHorizEdge
	}

	/// <summary>
	/// TORVOLIO-structure generation level (See <see cref = "NcNode#_eNcGenLevel">NcNode._eNcGenLevel</see>):
	/// </summary>
	public enum eNcGenLevelType
	{
		/// <summary>
		/// (0) empty structure (no solids)
		/// </summary>
		eSolidsNoGenerate = 0,
		/// <summary>
		/// (1) change (preferably) the parameter of solids (with/without changing the type of solids)
		/// </summary>
		eChangeParameter,
		/// <summary>
		/// (2) named by the roof shape (restricted generation levels); its own value
		/// </summary>
		eNcGenLevelNone
	}
	
	/// <summary>
	/// IR used to exit branch iteration functions
	/// used only internally (not static IR)
	/// </summary>
	enum eNcGenlevelResult
	{
		/// <summary>
		/// (0) -> iterate (stop = quit iteration)
		/// </summary>
		eAbort,
		/// <summary>
		/// (1) -> continue with iteration
		/// </summary>
		eContinue
	}

	/// <summary>
	/// Boolean operations for solids
	/// </summary>
	public enum eBooleanOperation
	{	/// <summary>
		/// (0) nothing
		/// </summary>
		eNothing		=0,
		/// <summary>
		/// (1) machined away
		/// </summary>
		eDifference		=1 , 
		/// <summary>
		/// (2) add up (results in an unrecognised component)
		/// </summary>
		eUnion			=2,
		/// <summary>
		/// (3) overlapping context (not a practical CSG-operation)
		/// </summary>
		eIntersection	=3	, 
		/// <summary>
		/// (4) additions to the current branch
		/// </summary>
  	eAddNode		=4,
		/// <summary>Names the CAM parameter classes set; each has its own value.</summary>
		Difference	= 5,
		eDiff	= 6,
		Minus	= 7,
		CUT	= 8,
		INTERSECT	= 9,
		DIFF	= 10,
		ADD	= 11,
		subtract	= 12,
		plus	= 13,
		cut	= 14,
		Plus	= 15,
		SUB	= 16,
		eMin	= 17,
		/// <summary>(1) machined away: 036 MiviLio/NcStruct/CAM/HouseLapJoints/ParaRidgeLap.cs:21-22 sets minus on the
		/// brick that "is subtracted", 060 Roof/RoofPrincipalCorniceDetails.cs:212-213 BO_SUB on the solid whose
		/// "Subtracting ... trims the cap".</summary>
		minus	= eDifference,
		BO_SUB	= eDifference
	}
}
