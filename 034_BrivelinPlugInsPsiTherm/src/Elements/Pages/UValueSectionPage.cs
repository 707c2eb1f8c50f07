using System;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of a U-value section: lettering, surface resistances, U-value, length and temperature factor.
	/// </summary>
	public class UValueSectionPage : CyUserDialogPage
	{
		private System.ComponentModel.IContainer components = null;

		private UltraGroupBox uGroupBox;
		private UltraLabel lbl0;
		private TextBox ctl0;
		private UltraLabel lbl1;
		private NumericEditor ctl1;
		private UltraLabel lbl2;
		private NumericEditor ctl2;
		private UltraLabel lbl3;
		private CheckBox ctl3;
		private UltraLabel lbl4;
		private NumericEditor ctl4;
		private UltraLabel lbl5;
		private NumericEditor ctl5;
		private UltraLabel lbl6;
		private NumericEditor ctl6;

		public UValueSectionPage()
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

				UValueSectionProperties props = Data as UValueSectionProperties;
				if (props == null)
				{
					return UpdateDialogDataResult.NoOperation;
				}

				UpdateDialogDataResult result;
				updatingDialogData = true;
				if (!updateDialogData)
				{
					ctl0.Text = props.Lettering;
					ctl1.Value = props.Rsi;
					ctl2.Value = props.Rse;
					ctl3.Checked = props.IsFreeUValue;
					ctl4.Value = props.UValue;
					ctl5.Value = props.UValueLenght;
					ctl6.Value = props.FxValue;
					result = UpdateDialogDataResult.DialogUpdated;
				}
				else
				{
					props.Lettering = ctl0.Text;
					props.Rsi = ctl1.Value;
					props.Rse = ctl2.Value;
					props.IsFreeUValue = ctl3.Checked;
					props.UValue = ctl4.Value;
					props.UValueLenght = ctl5.Value;
					props.FxValue = ctl6.Value;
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
			this.uGroupBox = new UltraGroupBox();
			this.lbl0 = CreateLabel(30, "Beschriftung");
			this.ctl0 = new TextBox();
			this.ctl0.Location = new System.Drawing.Point(183, 30);
			this.ctl0.Size = new System.Drawing.Size(120, 22);
			this.lbl1 = CreateLabel(60, "Rsi [m²K/W]");
			this.ctl1 = CreateEditor(60, 0, 10, 2, NumericValueType.Common);
			this.lbl2 = CreateLabel(90, "Rse [m²K/W]");
			this.ctl2 = CreateEditor(90, 0, 10, 2, NumericValueType.Common);
			this.lbl3 = CreateLabel(120, "Freier U-Wert");
			this.ctl3 = new CheckBox();
			this.ctl3.Location = new System.Drawing.Point(183, 120);
			this.ctl3.Size = new System.Drawing.Size(22, 22);
			this.lbl4 = CreateLabel(150, "U-Wert [W/(m²K)]");
			this.ctl4 = CreateEditor(150, 0, 100, 3, NumericValueType.Common);
			this.lbl5 = CreateLabel(180, "Länge");
			this.ctl5 = CreateEditor(180, 0, 1000, 3, NumericValueType.Length);
			this.lbl6 = CreateLabel(210, "Temperaturfaktor Fx");
			this.ctl6 = CreateEditor(210, 0, 10, 2, NumericValueType.Common);

			this.SuspendLayout();

			this.uGroupBox.Location = new System.Drawing.Point(14, 14);
			this.uGroupBox.Size = new System.Drawing.Size(330, 250);
			this.uGroupBox.Text = "U-Wert-Schnitt";
			this.uGroupBox.Controls.Add(this.lbl0);
			this.uGroupBox.Controls.Add(this.ctl0);
			this.uGroupBox.Controls.Add(this.lbl1);
			this.uGroupBox.Controls.Add(this.ctl1);
			this.uGroupBox.Controls.Add(this.lbl2);
			this.uGroupBox.Controls.Add(this.ctl2);
			this.uGroupBox.Controls.Add(this.lbl3);
			this.uGroupBox.Controls.Add(this.ctl3);
			this.uGroupBox.Controls.Add(this.lbl4);
			this.uGroupBox.Controls.Add(this.ctl4);
			this.uGroupBox.Controls.Add(this.lbl5);
			this.uGroupBox.Controls.Add(this.ctl5);
			this.uGroupBox.Controls.Add(this.lbl6);
			this.uGroupBox.Controls.Add(this.ctl6);

			this.Controls.Add(this.uGroupBox);
			this.Name = "UValueSectionPage";
			this.Size = new System.Drawing.Size(360, 280);
			this.ResumeLayout(false);
		}
	}
}
