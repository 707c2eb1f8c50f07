namespace Torvolio.CyCore.Guides
{
	/// <summary>
	/// How far a guide line reaches beyond its two points.
	/// </summary>
	public enum GuideLineExtensionType
	{
		/// <summary>From the first to the second point.</summary>
		SraightLineTwoPoint,
		/// <summary>Through both points, endless in both directions.</summary>
		StraightLineTwoPointExtended,
		/// <summary>Along the tangent through the points, endless.</summary>
		Tangent,
		/// <summary>Endless in both directions.</summary>
		Infinity
	}
}
