using System;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.ColorBar
{
	/// <summary>
	/// Dialog page of the colour bar: size of the bar and its scale texts.
	/// </summary>
	public class ColorBarPage : CyUserDialogPage
	{
		private System.ComponentModel.IContainer components = null;

		private UltraGroupBox uGroupBoxSize;
		private UltraLabel lblWidth;
		private NumericEditor numericEditorWidth;
		private UltraLabel lblHeight;
		private NumericEditor numericEditorHeight;

		private UltraGroupBox uGroupBoxText;
		private UltraLabel lblTextHeight;
		private NumericEditor numericEditorTextHeight;
		private UltraLabel lblStepKelvin;
		private NumericEditor numericEditorStepKelvin;
		private UltraLabel lblStepFlow;
		private NumericEditor numericEditorStepFlow;

		public ColorBarPage()
		{
			InitializeComponent();
		}

		/// <summary>
		/// updates the data with the dialog data
		/// </summary>
		/// <param name="updateDialogData">true if dialog data is to be updated</param>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			try
			{
				if (updatingDialogData)
				{
					return UpdateDialogDataResult.NoOperation;
				}

				ColorBarProperties props = Data as ColorBarProperties;
				if (props == null)
				{
					return UpdateDialogDataResult.NoOperation;
				}

				UpdateDialogDataResult result;
				updatingDialogData = true;
				if (!updateDialogData)
				{
					numericEditorWidth.Value = props.Width;
					numericEditorHeight.Value = props.Height;
					numericEditorTextHeight.Value = props.TextHeight;
					numericEditorStepKelvin.Value = props.TextStepKelvin;
					numericEditorStepFlow.Value = props.TextCntStepFlow;
					result = UpdateDialogDataResult.DialogUpdated;
				}
				else
				{
					props.Width = numericEditorWidth.Value;
					props.Height = numericEditorHeight.Value;
					props.TextHeight = numericEditorTextHeight.Value;
					props.TextStepKelvin = numericEditorStepKelvin.Value;
					props.TextCntStepFlow = (long)Math.Round(numericEditorStepFlow.Value);
					result = UpdateDialogDataResult.DataValidated;
				}
				updatingDialogData = false;
				return result;
			}
			catch (Exception ex)
			{
				updatingDialogData = false;
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return UpdateDialogDataResult.NoOperation;
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private static NumericEditor CreateEditor(int y, double min, double max, int decimals, NumericValueType type)
		{
			NumericEditor editor = new NumericEditor();
			editor.Location = new System.Drawing.Point(183, y);
			editor.Size = new System.Drawing.Size(120, 22);
			editor.MinValue = min;
			editor.MaxValue = max;
			editor.DecimalPlaces = decimals;
			editor.ValueType = type;
			return editor;
		}

		private static UltraLabel CreateLabel(int y, string text)
		{
			UltraLabel label = new UltraLabel();
			label.Location = new System.Drawing.Point(7, y);
			label.Size = new System.Drawing.Size(170, 22);
			label.Text = text;
			return label;
		}

		private void InitializeComponent()
		{
			this.uGroupBoxSize = new UltraGroupBox();
			this.lblWidth = CreateLabel(30, "Breite");
			this.numericEditorWidth = CreateEditor(30, 0.001, 100, 3, NumericValueType.Length);
			this.lblHeight = CreateLabel(60, "Höhe");
			this.numericEditorHeight = CreateEditor(60, 0.001, 100, 3, NumericValueType.Length);

			this.uGroupBoxText = new UltraGroupBox();
			this.lblTextHeight = CreateLabel(30, "Texthöhe");
			this.numericEditorTextHeight = CreateEditor(30, 0.001, 10, 3, NumericValueType.Length);
			this.lblStepKelvin = CreateLabel(60, "Temperaturschritt [K]");
			this.numericEditorStepKelvin = CreateEditor(60, 0.001, 1000, 2, NumericValueType.Common);
			this.lblStepFlow = CreateLabel(90, "Anzahl Schritte Wärmestrom");
			this.numericEditorStepFlow = CreateEditor(90, 1, 100, 0, NumericValueType.Common);

			this.SuspendLayout();

			this.uGroupBoxSize.Location = new System.Drawing.Point(14, 14);
			this.uGroupBoxSize.Size = new System.Drawing.Size(330, 95);
			this.uGroupBoxSize.Text = "Farbbalken";
			this.uGroupBoxSize.Controls.Add(this.lblWidth);
			this.uGroupBoxSize.Controls.Add(this.numericEditorWidth);
			this.uGroupBoxSize.Controls.Add(this.lblHeight);
			this.uGroupBoxSize.Controls.Add(this.numericEditorHeight);

			this.uGroupBoxText.Location = new System.Drawing.Point(14, 118);
			this.uGroupBoxText.Size = new System.Drawing.Size(330, 125);
			this.uGroupBoxText.Text = "Beschriftung";
			this.uGroupBoxText.Controls.Add(this.lblTextHeight);
			this.uGroupBoxText.Controls.Add(this.numericEditorTextHeight);
			this.uGroupBoxText.Controls.Add(this.lblStepKelvin);
			this.uGroupBoxText.Controls.Add(this.numericEditorStepKelvin);
			this.uGroupBoxText.Controls.Add(this.lblStepFlow);
			this.uGroupBoxText.Controls.Add(this.numericEditorStepFlow);

			this.Controls.Add(this.uGroupBoxSize);
			this.Controls.Add(this.uGroupBoxText);
			this.Name = "ColorBarPage";
			this.Size = new System.Drawing.Size(360, 260);
			this.ResumeLayout(false);
		}
	}
}
