using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Brivelin.PlugIns.PsiTherm.Elements.BoundaryLegend;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Places the boundary legend of a detail with its upper left corner at the picked point.
	/// </summary>
	public class ToolBoundaryLegend : ToolOnePoint
	{
		private readonly PsiDetailElement detail;

		public ToolBoundaryLegend(PsiDetailElement detail, Document doc, BFoil foil, string undoText, ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, null, exclusiveMode)
		{
			this.detail = detail;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			BoundaryLegendProperties props = Application.BaseProps.FindBaseProperties(typeof(BoundaryLegendElement), 0, typeof(BoundaryLegendProperties)) as BoundaryLegendProperties;
			if (props == null)
				props = new BoundaryLegendProperties(typeof(BoundaryLegendElement), 0);
			BoundaryLegendElement legend = new BoundaryLegendElement(document, props);
			legend.Move(new Vector3(lastTransferPoint), false);
			document.Insert(legend, detail != null ? detail.Foil : foil, undoText);
			return result;
		}
	}
}
