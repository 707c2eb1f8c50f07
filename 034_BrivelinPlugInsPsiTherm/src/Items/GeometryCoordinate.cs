namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// A numbered point of the outline of an input area or boundary.
	/// </summary>
	public class GeometryCoordinate
	{
		public string Name { get; set; }

		public int Number { get; set; }

		public double XCoord { get; set; }

		public double YCoord { get; set; }
	}
}
