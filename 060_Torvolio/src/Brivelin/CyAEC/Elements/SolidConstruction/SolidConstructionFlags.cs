using System;

namespace Brivelin.CyAEC.Elements.SolidConstruction
{
	/// <summary>
	/// Flags can be combined; None means no option is set.
	/// </summary>
	[Flags]
	public enum SolidConstructionFlags
	{
		None = 0,
		/// <summary>
		/// The Material of this Construction should be shown
		/// </summary>
		ShowMaterial = 1 << 0
	}
}
