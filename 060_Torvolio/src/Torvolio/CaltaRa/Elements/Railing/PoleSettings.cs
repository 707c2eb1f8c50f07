using System;

namespace Torvolio.CaltaRa.Elements.Railing
{
    /// <summary>
    /// Bit flags without a zero member; WithPoles is 1, AtBeginning is 2 and AtEnd is 4.
    /// </summary>
    [Flags]
	public enum PoleSettings
	{
		WithPoles = 1 << 0,
		AtBeginning = 1 << 1,
		AtEnd = 1 << 2,
		// poles set diagonally (the railing tool then reads the pole's depth as the railing's thickness)
		Diagonal = 1 << 3,
		// The callers name these; each has its own value.
		Bounding = 1 << 4, Hexagonal = 1 << 5, Left = 1 << 6, PoleOnly = 1 << 7, Protruding = 1 << 8, Right = 1 << 9,
		Normal = 1 << 10, None = 1 << 11, NoPoles = 1 << 12,
	}
}
