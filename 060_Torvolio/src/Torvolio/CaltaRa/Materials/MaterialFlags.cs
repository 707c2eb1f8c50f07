using System;

namespace Torvolio.CaltaRa.Materials
{
	/// <summary>
	/// Bit flags: values must stay powers of two so they can combine.
	/// </summary>
	[Flags]
	public enum MaterialFlags
	{
		None = 0,
		NoDialogPage2D = 1,
		NoDialogPage3D = 2,
		// The callers name these; each has its own value.
		Edited = 1 << 2,
	}
}
