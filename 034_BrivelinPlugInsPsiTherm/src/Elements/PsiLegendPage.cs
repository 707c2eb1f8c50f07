using System;
using Torvolio.CyGUI.Controls;
using Brivelin.PlugIns.PsiTherm.Elements.Pages;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Dialog page of a legend (<see cref="PsiLegendProperties"/>): height of its texts, symbol width and row distance.
	/// </summary>
	public abstract class PsiLegendPage : PsiDialogPage
	{
		private NumericEditor numericEditorTextHeight;
		private NumericEditor numericEditorSymbolWidth;
		private NumericEditor numericEditorRowDistance;

		/// <summary>
		/// The group box shows the legend's title, the page gets its name.
		/// </summary>
		protected PsiLegendPage(string title, string name)
		{
			InitializeComponent(title, name);
		}

		protected override bool ExchangeData(bool updateDialogData)
		{
			PsiLegendProperties props = Data as PsiLegendProperties;
			if (props == null)
			{
				return false;
			}

			if (!updateDialogData)
			{
				numericEditorTextHeight.Value = props.TextHeight;
				numericEditorSymbolWidth.Value = props.SymbolWidth;
				numericEditorRowDistance.Value = props.RowDistance;
			}
			else
			{
				props.TextHeight = numericEditorTextHeight.Value;
				props.SymbolWidth = numericEditorSymbolWidth.Value;
				props.RowDistance = numericEditorRowDistance.Value;
			}
			return true;
		}

		private void InitializeComponent(string title, string name)
		{
			this.SuspendLayout();

			AddGroupBox(title, 14, 125);
			this.numericEditorTextHeight = AddRow("Texthöhe", CreateEditor(0.001, 10, 3, NumericValueType.Length));
			this.numericEditorSymbolWidth = AddRow("Symbolbreite", CreateEditor(0.001, 10, 3, NumericValueType.Length));
			this.numericEditorRowDistance = AddRow("Zeilenabstand", CreateEditor(0.001, 10, 3, NumericValueType.Length));

			EndLayout(name, 160);
		}
	}
}
