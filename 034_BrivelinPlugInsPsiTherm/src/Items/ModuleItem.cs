namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// A module (a window or roof window built into the detail) of a calculation as it is
	/// exported: its lengths and its coupling coefficient.
	/// </summary>
	public class ModuleItem
	{
		public int Nr { get; set; }

		public string Description { get; set; }

		public bool IsAttachment { get; set; }

		/// <summary>Length of the module.</summary>
		public double L_mod { get; set; }

		/// <summary>Length to the module centre.</summary>
		public double L_x { get; set; }

		/// <summary>Coupling coefficient of the module in W/(m·K).</summary>
		public double L2D_mod { get; set; }

		public string Name { get; set; }

		public string TypeName { get; set; }
	}
}
