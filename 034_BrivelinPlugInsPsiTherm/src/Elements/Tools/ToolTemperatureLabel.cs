/*
 * Places a temperature label at the picked point. It uses the registered text properties, or new
 * default ones when none are registered. When the foil has a detail, the label's text is filled
 * from it before the label is inserted into the foil.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Brivelin.PlugIns.PsiTherm.Elements.Text;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Places a label showing the calculated temperature at the picked point of the detail.
	/// </summary>
	public class ToolTemperatureLabel : ToolOnePoint
	{
		public ToolTemperatureLabel(Document doc, BFoil foil, string undoText)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable)
		{
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			TextProperties textProps = Application.BaseProps.FindBaseProperties(typeof(TemperatureLabel), 0, typeof(TextProperties)) as TextProperties;
			if (textProps == null)
				textProps = new TextProperties(typeof(TemperatureLabel), 0);
			// Without a start view map the label gets a null view.
			IView view = StartViewMap != null ? StartViewMap.View : null;
			TemperatureLabel label = new TemperatureLabel(document, view, new Vector3(lastTransferPoint), textProps, null);
			PsiDetailElement detail = PsiDetailElement.Find(foil);
			// Without a detail on the foil the label is inserted without its text being updated.
			if (detail != null)
				label.UpdateText(detail);
			document.Insert(label, foil, undoText);
			return result;
		}
	}
}
