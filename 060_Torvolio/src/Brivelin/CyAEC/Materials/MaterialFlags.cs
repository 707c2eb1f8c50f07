using System;

namespace Brivelin.CyAEC.Materials
{
	/// <summary>
	/// Defined some Flags for a Material or a MaterialGroup.
	/// </summary>
	[Flags]
	public enum MaterialFlags
	{
		/// <summary>
		/// Flags can be combined, so both dialog pages can be hidden with a value of 3.
		/// </summary>
		None = 0,
		/// <summary>
		/// Do not show the Dialog Page for 2D Params
		/// </summary>
		NoDialogPage2D = 1 << 0,
		/// <summary>
		/// Do not show the Dialog Page for 3D Params
		/// </summary>
		NoDialogPage3D = 1 << 1
	}
}
