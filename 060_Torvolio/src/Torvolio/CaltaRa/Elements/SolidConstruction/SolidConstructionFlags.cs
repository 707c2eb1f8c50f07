/*
 * Bit flags for solid construction elements; ShowMaterial is the only set bit.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Collections;

namespace Torvolio.CaltaRa.Elements.SolidConstruction
{
	[Flags]
	public enum SolidConstructionFlags
	{
		None = 0,
		ShowMaterial = 1
	}
}
