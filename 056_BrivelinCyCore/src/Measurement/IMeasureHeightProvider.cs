namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// An object whose height a height measure shows.
	/// </summary>
	public interface IMeasureHeightProvider
	{
		double MeasureHeight { get; }
	}
}
