using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The directions in which a resizable object (<see cref="IResizableObject"/>) may be resized.
	/// </summary>
	[Flags]
	public enum ResizeModifications
	{
		None = 0,
		Width = 0x01,
		Depth = 0x02,
		Height = 0x04,
		lengthmove = 0x08,
		// named by the slab elements of 033
		Shortening = 0x10,
		ByHeight = 0x20,
		All = Width | Depth | Height
	}
}
