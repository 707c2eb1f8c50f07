/*
 * Flags for a segment cut at its Start (1), its End (2), or both (3).
 */
using System;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa.Elements.Wall;
namespace Torvolio.CaltaRa.Elements.PathConstruction
{
    [Flags]
	public enum SegmentCutType
	{
		None = 0,
		Start = 0x01,
		End = 0x02
	}
}
