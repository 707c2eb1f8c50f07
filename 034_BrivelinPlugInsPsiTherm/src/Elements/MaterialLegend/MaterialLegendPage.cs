using System;

namespace Brivelin.PlugIns.PsiTherm.Elements.MaterialLegend
{
	/// <summary>
	/// Dialog page of the material legend: height of its texts, symbol width and row distance.
	/// </summary>
	public class MaterialLegendPage : PsiLegendPage
	{
		public MaterialLegendPage()
			: base("Materiallegende", "MaterialLegendPage")
		{
		}
	}
}
