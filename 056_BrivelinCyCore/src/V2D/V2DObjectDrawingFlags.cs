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
	}
}
