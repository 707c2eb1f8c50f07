/*
 * Places a colour bar belonging to the given detail. On a picked point it takes the registered
 * colour bar properties, or new default ones when none are registered, makes the bar a child of
 * the detail, moves it to the last transferred point and inserts it into the tool's foil.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Brivelin.PlugIns.PsiTherm.Elements.ColorBar;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Places the colour bar of a detail at the picked point.
	/// </summary>
	public class ToolColorBar : ToolOnePoint
	{
		private readonly PsiDetailElement detail;

		public ToolColorBar(PsiDetailElement detail, Document doc, BFoil foil, string undoText, ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, null, exclusiveMode)
		{
			this.detail = detail;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			ColorBarProperties props = Application.BaseProps.FindBaseProperties(typeof(ColorBarElement), 0, typeof(ColorBarProperties)) as ColorBarProperties;
			if (props == null)
				props = new ColorBarProperties(typeof(ColorBarElement), 0);
			ColorBarElement colorBar = new ColorBarElement(document, props);
			colorBar.ParentObj = detail;
			colorBar.Move(new Vector3(lastTransferPoint), false);
			document.Insert(colorBar, foil, undoText);
			// The base result is passed on unchanged, so the colour bar does not change how the
			// tool continues.
			return result;
		}
	}
}
