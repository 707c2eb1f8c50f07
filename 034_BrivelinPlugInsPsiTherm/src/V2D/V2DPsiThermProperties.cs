using System;

namespace Brivelin.PlugIns.PsiTherm.V2D
{
	/// <summary>
	/// What a <see cref="V2DPsiTherm"/> draws of its plot.
	/// </summary>
	[Serializable]
	public class V2DPsiThermProperties
	{
		/// <summary>Scale of the plot's coordinates; 1 draws them as they are.</summary>
		public double elementScale = 1.0;
		/// <summary>Draw the outlines of the finite elements.</summary>
		public bool drawFEMElements;
		/// <summary>Fill the elements with the colour of their value.</summary>
		public bool drawFillColor;
		/// <summary>Opacity of the fill colour, 0 (invisible) to 1 (opaque).</summary>
		public double fillColorTrans = 1.0;
		/// <summary>Draw the isolines of the plot.</summary>
		public bool drawIsotherms;
	}
}
