/*
 * Supplies the legend for the shared legend tool. It builds a material legend from the registered
 * material legend properties, or from new default ones when none are registered. The base tool
 * moves the legend to the picked point and inserts it into the detail's foil.
 */
using System;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Brivelin.PlugIns.PsiTherm.Elements.MaterialLegend;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Places the material legend of a detail with its upper left corner at the picked point.
	/// </summary>
	public class ToolMaterialLegend : ToolPsiLegend
	{
		public ToolMaterialLegend(PsiDetailElement detail, Document doc, BFoil foil, string undoText, ExclusiveMode exclusiveMode)
			: base(detail, doc, foil, undoText, exclusiveMode)
		{
		}

		protected override AECElement CreateLegend()
		{
			MaterialLegendProperties props = Application.BaseProps.FindBaseProperties(typeof(MaterialLegendElement), 0, typeof(MaterialLegendProperties)) as MaterialLegendProperties;
			if (props == null)
				props = new MaterialLegendProperties(typeof(MaterialLegendElement), 0);
			return new MaterialLegendElement(document, props);
		}
	}
}
