/*
 * Dialog page for the colour bar's size and scale lettering. ExchangeData moves values between
 * five numeric editors and a ColorBarProperties object, in whichever direction the flag asks for.
 */
using System;
using Torvolio.CyGUI.Controls;
using Brivelin.PlugIns.PsiTherm.Elements.Pages;

namespace Brivelin.PlugIns.PsiTherm.Elements.ColorBar
{
	/// <summary>
	/// Dialog page of the colour bar: size of the bar and its scale texts.
	/// </summary>
	public class ColorBarPage : PsiDialogPage
	{
		private NumericEditor numericEditorWidth;
		private NumericEditor numericEditorHeight;

		private NumericEditor numericEditorTextHeight;
		private NumericEditor numericEditorStepKelvin;
		private NumericEditor numericEditorStepFlow;

		public ColorBarPage()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Returns false when the page data is not ColorBarProperties. A false flag fills the
		/// editors; a true flag writes them back.
		/// </summary>
		protected override bool ExchangeData(bool updateDialogData)
		{
			ColorBarProperties props = Data as ColorBarProperties;
			if (props == null)
			{
				return false;
			}

			if (!updateDialogData)
			{
				numericEditorWidth.Value = props.Width;
				numericEditorHeight.Value = props.Height;
				numericEditorTextHeight.Value = props.TextHeight;
				numericEditorStepKelvin.Value = props.TextStepKelvin;
				numericEditorStepFlow.Value = props.TextCntStepFlow;
			}
			else
			{
				props.Width = numericEditorWidth.Value;
				props.Height = numericEditorHeight.Value;
				props.TextHeight = numericEditorTextHeight.Value;
				props.TextStepKelvin = numericEditorStepKelvin.Value;
				// The editor holds a double, but the property is a long. Math.Round rounds halves
				// to even, so 9.6 gives 10 and 2.5 gives 2.
				props.TextCntStepFlow = (long)Math.Round(numericEditorStepFlow.Value);
			}
			return true;
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();

			AddGroupBox("Farbbalken", 14, 95);
			this.numericEditorWidth = AddRow("Breite", CreateEditor(0.001, 100, 3, NumericValueType.Length));
			this.numericEditorHeight = AddRow("Höhe", CreateEditor(0.001, 100, 3, NumericValueType.Length));

			AddGroupBox("Beschriftung", 118, 125);
			this.numericEditorTextHeight = AddRow("Texthöhe", CreateEditor(0.001, 10, 3, NumericValueType.Length));
			this.numericEditorStepKelvin = AddRow("Temperaturschritt [K]", CreateEditor(0.001, 1000, 2, NumericValueType.Common));
			this.numericEditorStepFlow = AddRow("Anzahl Schritte Wärmestrom", CreateEditor(1, 100, 0, NumericValueType.Common));

			EndLayout("ColorBarPage", 260);
		}
	}
}
