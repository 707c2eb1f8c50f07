using System.Collections.Generic;

namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// A U-value section of the detail as it is exported: its position, U value, length and the
	/// temperature correction factor Fx.
	/// </summary>
	public class InputDataUValue
	{
		private List<GeometryUValuePosition> inputData_UValueGeometryList = new List<GeometryUValuePosition>();

		public List<GeometryUValuePosition> InputData_UValueGeometryList
		{
			get { return inputData_UValueGeometryList; }
		}

		public string Name { get; set; }

		public string ShortName { get; set; }

		public double ValueU { get; set; }

		public double ValueLength { get; set; }

		public double Fx { get; set; }

		public string FxName { get; set; }

		public string FxLongName { get; set; }
	}
}
