using System;

using Torvolio.CyCore.Hatchures;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The physical and drawing data of a building material: its hatch in sections and plans and
	/// its densities for the quantity and weight calculations.
	/// </summary>
	public interface IMaterialInfo
	{
		/// <summary>
		/// The fill the material's areas are drawn with.
		/// </summary>
		HatchFillProperties FillStyle { get; }

		/// <summary>
		/// The raw density of the material.
		/// </summary>
		double RawDensity { get; }

		/// <summary>
		/// The weight density of the material.
		/// </summary>
		double WeightDensity { get; }
	}
}
