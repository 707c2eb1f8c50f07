namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// One step of the exported psi value calculation: its number, formula, short name and value.
	/// </summary>
	public class PsiValueCalcRow
	{
		public int Nr { get; set; }

		public string Formula { get; set; }

		public string ShortName { get; set; }

		public double Value { get; set; }
	}
}
