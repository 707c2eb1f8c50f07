using System.Drawing;

namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// A material of a calculation as it is exported: name, thermal conductivities, colour and
	/// picture.
	/// </summary>
	public class MaterialItem
	{
		/// <summary>Thermal conductivity in W/(m·K).</summary>
		public double Lambda { get; set; }

		/// <summary>Thermal conductivity in y direction in W/(m·K).</summary>
		public double LambdaY { get; set; }

		public string Name { get; set; }

		public Bitmap PictureMaterial { get; set; }

		/// <summary>Colour the material is drawn with.</summary>
		public Color Color { get; set; }

		/// <summary>
		/// A brush of the material colour.
		/// </summary>
		public Brush GetBrush()
		{
			return new SolidBrush(Color);
		}
	}
}
