using System;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// How a 2D view object is drawn at the moment (highlighted, pale...).
	/// </summary>
	[Flags]
	public enum V2DObjectDrawingFlags
	{
		None = 0,
		Highlighted = 1 << 0,
		Pale = 1 << 1,
		// 061 V2DPlanChild.Draw colours with Selected and Inactive where the Draw of every other 2D object
		// (V2DLine.cs, V2DPoint.cs, V2DMultiLines.cs, V2DText.cs...) colours with Highlighted and Pale
		Selected = Highlighted,
		Inactive = Pale,
	}
}
