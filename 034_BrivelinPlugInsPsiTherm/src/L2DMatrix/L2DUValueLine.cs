namespace Brivelin.PlugIns.PsiTherm.L2DMatrix
{
	/// <summary>
	/// One U-value term of a room's psi value: U times length times factor.
	/// </summary>
	public class L2DUValueLine
	{
		public string Name { get; set; }

		public double UValue { get; set; }

		public double Lenght { get; set; }

		public double Factor { get; set; }

		public double L2dResult { get; set; }
	}
}
