using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Brivelin.PlugIns.PsiTherm.Elements.MaterialLegend;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Places the material legend of a detail with its upper left corner at the picked point.
	/// </summary>
	public class ToolMaterialLegend : ToolOnePoint
	{
		private readonly PsiDetailElement detail;

		public ToolMaterialLegend(PsiDetailElement detail, Document doc, BFoil foil, string undoText, ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, null, exclusiveMode)
		{
			this.detail = detail;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			MaterialLegendProperties props = Application.BaseProps.FindBaseProperties(typeof(MaterialLegendElement), 0, typeof(MaterialLegendProperties)) as MaterialLegendProperties;
			if (props == null)
				props = new MaterialLegendProperties(typeof(MaterialLegendElement), 0);
			MaterialLegendElement legend = new MaterialLegendElement(document, props);
			legend.Move(new Vector3(lastTransferPoint), false);
			document.Insert(legend, detail != null ? detail.Foil : foil, undoText);
			return result;
		}
	}
}
