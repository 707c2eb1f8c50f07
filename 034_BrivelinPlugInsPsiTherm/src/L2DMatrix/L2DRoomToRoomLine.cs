namespace Brivelin.PlugIns.PsiTherm.L2DMatrix
{
	/// <summary>
	/// The coupling of a room to one other room: L2D, the temperature difference and factor it is
	/// weighted with, and the heat flow.
	/// </summary>
	public class L2DRoomToRoomLine
	{
		public string Name { get; set; }

		public double DeltaT { get; set; }

		public double Factor { get; set; }

		public double L2dValue { get; set; }

		public double L2dValueMultFactor { get; set; }

		public double Q { get; set; }
	}
}
