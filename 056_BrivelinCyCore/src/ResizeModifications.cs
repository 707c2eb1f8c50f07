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
		All = Width | Depth | Height
	}
}
