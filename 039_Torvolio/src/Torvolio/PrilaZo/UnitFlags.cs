using System;

namespace Torvolio.PrilaZo {
	/// <summary>
	/// How values are presented (<see cref="Unit.Flags"/>).
	/// </summary>
	[Flags]
	public enum UnitFlags {
		None = 0,
		/// <summary>Lengths in feet or inches are written in the imperial (feet-inch-fraction) format.</summary>
		UseImperialFormat = 1,
		/// <summary>Lengths in feet are written as feet and inches.</summary>
		CombineFeetInch = 2,
		/// <summary>The user is asked for the fraction to use.</summary>
		AskForFraction = 4,
		/// <summary>The global <see cref="Unit.Precision"/> is used.</summary>
		UseGlobalPrecision = 8,
		/// <summary>The start wizard sets the imperial choice under this name (057 StartWizard.cs); nothing else sets
		/// the flag that <see cref="Unit"/> reads as UseImperialFormat (039 Unit.cs).</summary>
		UseImperial = UseImperialFormat
	}
}
