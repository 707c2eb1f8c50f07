using System.Drawing;

namespace Brivelin.PlugIns.PsiTherm.L2DMatrix
{
	/// <summary>
	/// One line of the exported L2D matrix: the room name and up to eight values as text, with the
	/// room's temperature picture.
	/// </summary>
	public class L2DMatrixLine
	{
		public string Name { get; set; }

		public string Value1 { get; set; }

		public string Value2 { get; set; }

		public string Value3 { get; set; }

		public string Value4 { get; set; }

		public string Value5 { get; set; }

		public string Value6 { get; set; }

		public string Value7 { get; set; }

		public string Value8 { get; set; }

		/// <summary>Temperature field of the room's unit-load solution.</summary>
		public Bitmap PictureGradientColor { get; set; }
	}
}
