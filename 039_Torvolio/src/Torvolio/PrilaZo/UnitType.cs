namespace Torvolio.PrilaZo {
	/// <summary>
	/// The kinds of physical quantity the program shows with units. The values run from 0
	/// without gaps: <see cref="GlobalConfig.Units"/> is indexed by them. The callers read
	/// Units[1] as lengths, [2] as angles, [10] as areas, [11] as volumes, [14] as currency and
	/// [15] as energy (kWh); the kinds between follow the order of the units' default descriptions.
	/// None, Metric, Surface, RoomArea and the names from WORLD_UNIT_LENGTH on are the names the quantities
	/// and terrain plug-ins use.
	/// </summary>
	public enum UnitType {
		Common = 0,
		Length = 1,
		Angle = 2,
		Percentage = 3,
		Density = 4,
		WeightDensity = 5,
		ThermalConductivity = 6,
		ThermalCapacity = 7,
		Stress = 8,
		Ratio = 9,
		Area = 10,
		Volume = 11,
		Power = 12,
		PeakPower = 13,
		Currency = 14,
		Energy = 15,
		Unknown = 16,
		None = 17,
		Metric = 18,
		Surface = 19,
		RoomArea = 20,
		// the names of the quantity survey's room, story and foundation nodes (072)
		WORLD_UNIT_LENGTH = 21,
		WORLD_UNIT_AREA = 22,
		WORLD_UNIT_VOLUME = 23,
		utLength = 24,
		utAreaOrDimension = 25,
		utVolume = 26,
		// the names of the terrain's excavation volumes page (050)
		eUTSize2 = 27,
		eUTSize3 = 28,
		// the units of the numeric editors' value types of the same names (NumericValueType)
		KWhPerKWp = 29,
		MilliMeter = 30,
		Measure = 31,
		Integer = 32
	}
}
