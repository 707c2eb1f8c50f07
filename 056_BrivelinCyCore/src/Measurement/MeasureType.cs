namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// The kinds of measure: one distance, chains of distances (automatic or picked), heights and cumulative chains.
	/// </summary>
	public enum MeasureType
	{
		Single,
		MultiAuto,
		MultiNPoints,
		Height1,
		Height2,
		CumulativeAuto,
		CumulativeNPoints,
	}
}
