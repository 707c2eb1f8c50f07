namespace Torvolio.PrilaZo {
	/// <summary>
	/// The finest fraction of an inch shown in the imperial format; the value is the
	/// denominator.
	/// </summary>
	public enum FractionalPrecision {
		Half = 2,
		Quarter = 4,
		Eighth = 8,
		Sixteenth = 16,
		ThirtySecond = 32,
		SixtyFourth = 64
	}
}
