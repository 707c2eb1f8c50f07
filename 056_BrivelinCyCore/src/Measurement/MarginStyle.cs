namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// How the ends of a dimension line are marked.
	/// </summary>
	public enum MarginStyle
	{
		/// <summary>A slanted tick.</summary>
		Line,
		/// <summary>A small circle.</summary>
		Circle,
		/// <summary>A dot inside the guide lines.</summary>
		Interior,
		/// <summary>An open arrow.</summary>
		ArrowRight,
		/// <summary>A filled arrow.</summary>
		ArrowClosed,
		/// <summary>A tick slanted the other way.</summary>
		BackSlash
	}
}
