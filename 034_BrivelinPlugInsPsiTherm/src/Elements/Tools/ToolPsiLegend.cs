using System;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Places a legend of a detail with its upper left corner at the picked point; the derived tools make the legend.
	/// </summary>
	public abstract class ToolPsiLegend : ToolOnePoint
	{
		private readonly PsiDetailElement detail;

		protected ToolPsiLegend(PsiDetailElement detail, Document doc, BFoil foil, string undoText, ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, null, exclusiveMode)
		{
			this.detail = detail;
		}

		/// <summary>
		/// A new legend with the default properties.
		/// </summary>
		protected abstract AECElement CreateLegend();

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			AECElement legend = CreateLegend();
			legend.Move(new Vector3(lastTransferPoint), false);
			document.Insert(legend, detail != null ? detail.Foil : foil, undoText);
			return result;
		}
	}
}
