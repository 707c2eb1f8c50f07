namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// Position and direction of a U-value section.
	/// </summary>
	public class GeometryUValuePosition
	{
		/// <summary>Direction angle of the section.</summary>
		public double Direction { get; set; }

		public double XPos { get; set; }

		public double YPos { get; set; }
	}
}
