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
		/// <summary>Pages the first commit's beam page, panels, CAM parameters and roof bill of quantities name; each has its own value.</summary>
		eLoc_Pkt	= 7,
		ePageZ		= 8,
		ePage4Side	= 9,
		Front		= 10,
		Cross		= 11,
		none		= 12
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
		/// <summary>(9) named by the first commit's steel girder tool; its own value</summary>
		calcLine=9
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
		eChangeParameter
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
		/// <summary>Names the first commit's CAM parameter classes set; each has its own value.</summary>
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
