using System.Collections.Generic;
using System.Drawing;

namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// A material area of the detail as it is exported: material name, position, conductivity (in
	/// x and y), its fill and its outline points.
	/// </summary>
	public class InputDataMaterialArea
	{
		private List<GeometryCoordinate> inputData_AreaGeometryList = new List<GeometryCoordinate>();

		private Brush brush;

		public string Name { get; set; }

		public string ShortName { get; set; }

		public double Lambda { get; set; }

		public double LambdaY { get; set; }

		public Bitmap PictureMaterial { get; set; }

		public List<GeometryCoordinate> InputData_AreaGeometryList
		{
			get { return inputData_AreaGeometryList; }
		}

		/// <summary>
		/// Sets the fill the area is drawn with.
		/// </summary>
		public void SetBrush(Brush areaBrush)
		{
			brush = areaBrush;
		}

		/// <summary>
		/// The fill the area is drawn with (a solid colour or a hatch).
		/// </summary>
		public Brush GetBrush()
		{
			return brush;
		}
	}
}
