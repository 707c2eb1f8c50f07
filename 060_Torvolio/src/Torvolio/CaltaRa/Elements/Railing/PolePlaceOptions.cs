using System;

namespace Torvolio.CaltaRa.Elements.Railing
{
    /// <summary>
    /// None is 1 and not 0, so a value of 0 sets no named flag, and None can be combined with Start
    /// and End.
    /// </summary>
    [Flags]
	public enum PolePlaceOptions
	{
		None = 1 << 0,
		Start = 1 << 1,
		End = 1 << 2,
		/// <summary>060 Railing/RailingSegment.cs gives the last segment Both, "poles at both ends", and reads it as Start and End.</summary>
		Both = Start | End
	}
}
