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
		Manual = 256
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
