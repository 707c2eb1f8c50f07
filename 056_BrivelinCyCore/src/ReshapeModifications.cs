using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The ways a reshapeable object (IReshapeable) lets its outline be changed.
	/// </summary>
	[Flags]
	public enum ReshapeModifications
	{
		None = 0,
		Resize = 1 << 0,
		Move = 1 << 1,
		Scale = 1 << 2,
	}
}
