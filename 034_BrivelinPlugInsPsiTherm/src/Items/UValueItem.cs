namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// A U-value section of a calculation as it is exported: its U-value, length and temperature
	/// correction factor Fx.
	/// </summary>
	public class UValueItem
	{
		public double Fx { get; set; }

		public string FxLongName { get; set; }

		public string FxName { get; set; }

		public string Name { get; set; }

		public string ShortName { get; set; }

		public double ValueLength { get; set; }

		public double ValueU { get; set; }
	}
}
