namespace Torvolio.PrilaZo {
	/// <summary>
	/// The kinds of physical quantity the program shows with units. The values run from 0
	/// without gaps: <see cref="GlobalConfig.Units"/> is indexed by them.
	/// </summary>
	public enum UnitType {
		Common = 0,
		Length,
		Area,
		Volume,
		Angle,
		Percentage,
		Ratio,
		Density,
		WeightDensity,
		ThermalConductivity,
		ThermalCapacity,
		Stress,
		Power,
		PeakPower,
		Energy,
		Currency,
		Unknown
	}
}
