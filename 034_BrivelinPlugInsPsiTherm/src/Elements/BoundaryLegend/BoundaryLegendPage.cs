using System;

namespace Brivelin.PlugIns.PsiTherm.Elements.BoundaryLegend
{
	/// <summary>
	/// Dialog page of the boundary condition legend: height of its texts, symbol width and row distance.
	/// </summary>
	public class BoundaryLegendPage : PsiLegendPage
	{
		public BoundaryLegendPage()
			: base("Legende Randbedingungen", "BoundaryLegendPage")
		{
		}
	}
}
