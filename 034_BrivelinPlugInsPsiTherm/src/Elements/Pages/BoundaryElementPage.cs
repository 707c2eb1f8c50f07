using System;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of a heat boundary: name, temperatures and surface resistances of its boundary condition, room number, temperature factor and lettering.
	/// </summary>
	public class BoundaryElementPage : CyUserDialogPage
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
		private NumericEditor ctl3;
		private UltraLabel lbl4;
		private NumericEditor ctl4;
		private UltraLabel lbl5;
		private NumericEditor ctl5;
		private UltraLabel lbl6;
		private CheckBox ctl6;
		private UltraLabel lbl7;
		private NumericEditor ctl7;
		private UltraLabel lbl8;
		private CheckBox ctl8;

		public BoundaryElementPage()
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

				BoundaryPropertries props = Data as BoundaryPropertries;
				if (props == null)
				{
					return UpdateDialogDataResult.NoOperation;
				}

				UpdateDialogDataResult result;
				updatingDialogData = true;
				if (!updateDialogData)
				{
					ctl0.Text = props.Data.name;
					ctl1.Value = props.Data.psiTemp;
					ctl2.Value = props.Data.psiRs;
					ctl3.Value = props.Data.fTemp;
					ctl4.Value = props.Data.fRs;
					ctl5.Value = props.RoomNumber;
					ctl6.Checked = props.TakeFx;
					ctl7.Value = props.FactorFx;
					ctl8.Checked = props.WithCustomizeLettering;
					result = UpdateDialogDataResult.DialogUpdated;
				}
				else
				{
					props.Data.name = ctl0.Text;
					props.Data.psiTemp = ctl1.Value;
					props.Data.psiRs = ctl2.Value;
					props.Data.fTemp = ctl3.Value;
					props.Data.fRs = ctl4.Value;
					props.RoomNumber = (int)Math.Round(ctl5.Value);
					props.TakeFx = ctl6.Checked;
					props.FactorFx = ctl7.Value;
					props.WithCustomizeLettering = ctl8.Checked;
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
			this.lbl0 = CreateLabel(30, "Bezeichnung");
			this.ctl0 = new TextBox();
			this.ctl0.Location = new System.Drawing.Point(183, 30);
			this.ctl0.Size = new System.Drawing.Size(120, 22);
			this.lbl1 = CreateLabel(60, "Temperatur Psi [°C]");
			this.ctl1 = CreateEditor(60, -100, 100, 1, NumericValueType.Common);
			this.lbl2 = CreateLabel(90, "Rs Psi [m²K/W]");
			this.ctl2 = CreateEditor(90, 0, 10, 2, NumericValueType.Common);
			this.lbl3 = CreateLabel(120, "Temperatur fRsi [°C]");
			this.ctl3 = CreateEditor(120, -100, 100, 1, NumericValueType.Common);
			this.lbl4 = CreateLabel(150, "Rs fRsi [m²K/W]");
			this.ctl4 = CreateEditor(150, 0, 10, 2, NumericValueType.Common);
			this.lbl5 = CreateLabel(180, "Raumnummer");
			this.ctl5 = CreateEditor(180, 0, 1000, 0, NumericValueType.Common);
			this.lbl6 = CreateLabel(210, "Temperaturfaktor übernehmen");
			this.ctl6 = new CheckBox();
			this.ctl6.Location = new System.Drawing.Point(183, 210);
			this.ctl6.Size = new System.Drawing.Size(22, 22);
			this.lbl7 = CreateLabel(240, "Temperaturfaktor Fx");
			this.ctl7 = CreateEditor(240, 0, 10, 2, NumericValueType.Common);
			this.lbl8 = CreateLabel(270, "Ausführliche Beschriftung");
			this.ctl8 = new CheckBox();
			this.ctl8.Location = new System.Drawing.Point(183, 270);
			this.ctl8.Size = new System.Drawing.Size(22, 22);

			this.SuspendLayout();

			this.uGroupBox.Location = new System.Drawing.Point(14, 14);
			this.uGroupBox.Size = new System.Drawing.Size(330, 310);
			this.uGroupBox.Text = "Randbedingung";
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
			this.uGroupBox.Controls.Add(this.lbl7);
			this.uGroupBox.Controls.Add(this.ctl7);
			this.uGroupBox.Controls.Add(this.lbl8);
			this.uGroupBox.Controls.Add(this.ctl8);

			this.Controls.Add(this.uGroupBox);
			this.Name = "BoundaryElementPage";
			this.Size = new System.Drawing.Size(360, 340);
			this.ResumeLayout(false);
		}
	}
}
