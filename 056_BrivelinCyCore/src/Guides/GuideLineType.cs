namespace Torvolio.CyCore.Guides
{
	/// <summary>
	/// How a guide line is drawn.
	/// </summary>
	public enum GuideLineType
	{
		/// <summary>With the pen of the guide's line properties.</summary>
		LinePen,
		/// <summary>As a segment between its points.</summary>
		Segment
	}
}
