using System;

namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// Result row of one heat boundary: its number, kind, surface resistance, temperature, length
	/// and the heat flow through it.
	/// </summary>
	[Serializable]
	public class BoundaryItem
	{
		/// <summary>Heat flow through the boundary in W/m.</summary>
		public double HeatFlow_q { get; set; }

		public bool IsAdiabat { get; set; }

		public double Length { get; set; }

		/// <summary>Number of the boundary section.</summary>
		public int Number { get; set; }

		/// <summary>Surface resistance in m²K/W.</summary>
		public double Rs { get; set; }

		public double Temperature { get; set; }

		/// <summary>Name of the kind of boundary condition.</summary>
		public string Typ { get; set; }
	}
}
