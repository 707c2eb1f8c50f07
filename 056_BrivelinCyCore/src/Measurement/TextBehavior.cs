namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// Where the text of a dimension line stands: above, on or below the line.
	/// </summary>
	public enum TextBehavior
	{
		Top,
		Middle,
		Bottom
	}
}
