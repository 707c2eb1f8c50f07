using System;
using System.Globalization;
using Torvolio.CyCore;
using Torvolio.CyCore.Text;
using Torvolio.CyGUI.Drawing;

namespace Brivelin.PlugIns.PsiTherm.Elements.Text
{
	/// <summary>
	/// A text variable of the thermal bridge plug-in: a result of the first calculated detail of
	/// the text's document. A key it cannot evaluate (or a document without a calculated detail)
	/// evaluates to itself.
	/// </summary>
	public class PsiThermTextVariable : TextVariable
	{
		public PsiThermTextVariable(string key, string name)
			: base(key, name)
		{
		}

		public override string GetValue(TextVariableArgs args)
		{
			CoreTextVariableArgs coreArgs = args as CoreTextVariableArgs;
			PsiDetailElement detail = coreArgs != null ? FindCalculatedDetail(coreArgs.Document) : null;
			if (detail != null && detail.ResultsPsiCalc != null)
			{
				if (internalKey == Constants.TextVar_Psiv2D)
				{
					return detail.ResultsPsiCalc.Value_Psi.ToString("F3", CultureInfo.CurrentCulture);
				}
			}
			return base.GetValue(args);
		}

		/// <summary>
		/// The first detail of the document's views that holds a result, or null.
		/// </summary>
		private static PsiDetailElement FindCalculatedDetail(Document document)
		{
			if (document == null || document.DocumentGroup == null)
			{
				return null;
			}
			foreach (BaseObject baseObject in document.DocumentGroup.BaseObjectList)
			{
				BView2D view = baseObject as BView2D;
				if (view != null)
				{
					PsiDetailElement element = PsiDetailElement.Find(view.BaseObjectList);
					if (element != null && element.IsCalculated())
					{
						return element;
					}
				}
			}
			return null;
		}
	}
}
