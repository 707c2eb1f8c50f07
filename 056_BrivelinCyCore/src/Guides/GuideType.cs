namespace Torvolio.CyCore.Guides
{
	/// <summary>
	/// The kind of a guide.
	/// </summary>
	public enum GuideType
	{
		/// <summary>A straight guide through two points.</summary>
		Straight,
		/// <summary>A guide lying in the horizontal plane of its points.</summary>
		Horizontal,
		/// <summary>A guide line (drawn as a line of the 2D views).</summary>
		Line
	}
}
