/*
 * Declares enums for the attachment kind, roof type, profile mounting direction and the kinds of
 * items in an assembly system.
 */
using System;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PlugIns.SolarPlants.Flat;
using Torvolio.CyMath.Collections;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.CyCore.Tools;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
	public enum AttachementType
	{
		OnRoof = 0,
		InRoof = 1,
		Flat = 2,
		/// <summary>
		/// All is the plain value 3, not a bit combination, since this enum has no Flags attribute.
		/// </summary>
		All = 3
	}

	/// <summary>
	/// The values are powers of two, so roof types can be combined: PitchRoof | FlatRoof is 5.
	/// </summary>
	[Flags]
	public enum RoofType
	{
		PitchRoof = 1,
		GableRoof = 2,
		FlatRoof = 4,
		HippedRoof = 8,
	}

	/// <summary>
	/// Profilausrichtung
	/// </summary>
	[Flags]
	public enum MountingDirection
	{
		/// <summary>
		/// Implicit values 0, 1 and 2, so None is 0 and no value stands for Vertical | Horizontal.
		/// </summary>
		None,
		Vertical,
		Horizontal,
	}

	/// <summary>
	/// Elemente der Halterung
	/// </summary>
	public enum AssemblySystemItemType
	{
		Profile,
		Clamp,
		Anchor,
		ClickTopAnchor,
	}
}
