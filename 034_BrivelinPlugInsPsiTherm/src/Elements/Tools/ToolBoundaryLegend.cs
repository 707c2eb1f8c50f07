/*
 * Gives the legend tool a boundary legend element, built from the registered boundary legend
 * properties at index 0, or from a new default set when none are registered.
 */
using System;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Brivelin.PlugIns.PsiTherm.Elements.BoundaryLegend;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Places the boundary legend of a detail with its upper left corner at the picked point.
	/// </summary>
	public class ToolBoundaryLegend : ToolPsiLegend
	{
		public ToolBoundaryLegend(PsiDetailElement detail, Document doc, BFoil foil, string undoText, ExclusiveMode exclusiveMode)
			: base(detail, doc, foil, undoText, exclusiveMode)
		{
		}

		protected override AECElement CreateLegend()
		{
			BoundaryLegendProperties props = Application.BaseProps.FindBaseProperties(typeof(BoundaryLegendElement), 0, typeof(BoundaryLegendProperties)) as BoundaryLegendProperties;
			// Without registered properties the legend is still created, with the defaults of the
			// new properties.
			if (props == null)
				props = new BoundaryLegendProperties(typeof(BoundaryLegendElement), 0);
			return new BoundaryLegendElement(document, props);
		}
	}
}
