namespace FenviVan.MelvaTix.Elements.Common
{
	using System;

	/// <summary>
	/// Flags für manuell veränderte Bauteile
	/// </summary>
	[Flags]
	public enum ComponentManuelFlags
	{
		/// <summary>
		/// Bit flags that can be combined; each value is a separate power of two.
		/// </summary>
		geometrical = 1,
		material = 2,
		rotated = 4,
		transformed = 8,
		copied = 16,
		removed_CNC = 32,
		roofAutoPlaced = 64,
		ManuelDivide_NotFloor = 128,
		Manual = 256,
		/// <summary>Flags the bar elements and beam areas name; each has its own bit.</summary>
		AreaNetPolyAdaptAll = 512,
		DividePosAdaptAll = 1024,
		BManualDefined = 2048,
		BManualDefinedCutAxis = 4096,
		BManualDefinedCutLargeAngle = 8192,
		ManuelGeom = 16384,
		/// <summary>The geometrical flag: the beam area divide page (037 RoofConsEx/Pages/BeamAreaDividePage.cs) clears "all geometrical flags, not only the Truss bit" with RemoveAllGeometricalFlags, and enables its override box only while the Truss flag is set, which the beam area's beams set as geometrical when they are changed.</summary>
		ManuelDivide_Truss = geometrical
	}

	/// <summary>
	/// Ausrichtung an der Wand
	/// </summary>
	public enum eWallOrientation
	{
		/// <summary>
		/// Where the element sits across the wall width.
		/// </summary>
		left,
		middle,
		right
	}
}
