using System.Collections.Generic;
using System.Drawing;

namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// A heat boundary of the detail as it is exported: its points, type, the temperature and
	/// surface resistance (for psi and for fRsi), its length and its heat flow.
	/// </summary>
	public class InputDataBoundary
	{
		private List<GeometryCoordinate> inputData_BoundaryGeometryList = new List<GeometryCoordinate>();

		public List<GeometryCoordinate> InputData_BoundaryGeometryList
		{
			get { return inputData_BoundaryGeometryList; }
		}

		public int Number { get; set; }

		public string Name { get; set; }

		public string ShortName { get; set; }

		public string Typ { get; set; }

		public bool IsAdiabat { get; set; }

		public bool IsInside { get; set; }

		public Color BoundaryColor { get; set; }

		public double Length { get; set; }

		public double Rs { get; set; }

		public double RsOnlyForPsi { get; set; }

		public double RsOnlyForFRSI { get; set; }

		public double Temperature { get; set; }

		public double TemperatureOnlyForPsi { get; set; }

		public double TemperatureOnlyForFRSI { get; set; }

		public double HeatFlow { get; set; }
	}
}
