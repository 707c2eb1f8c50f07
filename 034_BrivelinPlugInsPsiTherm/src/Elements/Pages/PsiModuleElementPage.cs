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
	/// Dialog page of a window module: name, description, distance L_x, calculation type, reference type and attachment. Outside the module mode the module values are shown but not edited.
	/// </summary>
	public class PsiModuleElementPage : CyUserDialogPage
	{
		private System.ComponentModel.IContainer components = null;

		private UltraGroupBox uGroupBox;
		private UltraLabel lbl0;
		private TextBox ctl0;
		private UltraLabel lbl1;
		private TextBox ctl1;
		private UltraLabel lbl2;
		private NumericEditor ctl2;
		private UltraLabel lbl3;
		private ComboBox ctl3;
		private UltraLabel lbl4;
		private ComboBox ctl4;
		private UltraLabel lbl5;
		private CheckBox ctl5;

		public PsiModuleElementPage(bool isModule)
		{
			InitializeComponent();
			ctl2.Enabled = isModule;
			ctl3.Enabled = isModule;
			ctl4.Enabled = isModule;
			ctl5.Enabled = isModule;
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

				PsiModuleProperties props = Data as PsiModuleProperties;
				if (props == null)
				{
					return UpdateDialogDataResult.NoOperation;
				}

				UpdateDialogDataResult result;
				updatingDialogData = true;
				if (!updateDialogData)
				{
					ctl0.Text = props.Name;
					ctl1.Text = props.Description;
					ctl2.Value = props.L_x;
					ctl3.SelectedIndex = (int)props.ModuleCalcType;
					ctl4.SelectedIndex = (int)props.BB2Typ;
					ctl5.Checked = props.IsAttachment;
					result = UpdateDialogDataResult.DialogUpdated;
				}
				else
				{
					props.Name = ctl0.Text;
					props.Description = ctl1.Text;
					props.L_x = ctl2.Value;
					props.ModuleCalcType = (ePsiThermModuleCalcType)ctl3.SelectedIndex;
					props.BB2Typ = (eModuleReferencTyp)ctl4.SelectedIndex;
					props.IsAttachment = ctl5.Checked;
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
			this.lbl0 = CreateLabel(30, "Name");
			this.ctl0 = new TextBox();
			this.ctl0.Location = new System.Drawing.Point(183, 30);
			this.ctl0.Size = new System.Drawing.Size(120, 22);
			this.lbl1 = CreateLabel(60, "Beschreibung");
			this.ctl1 = new TextBox();
			this.ctl1.Location = new System.Drawing.Point(183, 60);
			this.ctl1.Size = new System.Drawing.Size(120, 22);
			this.lbl2 = CreateLabel(90, "Abstand L_x");
			this.ctl2 = CreateEditor(90, 0, 100, 3, NumericValueType.Length);
			this.lbl3 = CreateLabel(120, "Berechnungsart");
			this.ctl3 = new ComboBox();
			this.ctl3.DropDownStyle = ComboBoxStyle.DropDownList;
			this.ctl3.Items.AddRange(Enum.GetNames(typeof(ePsiThermModuleCalcType)));
			this.ctl3.Location = new System.Drawing.Point(183, 120);
			this.ctl3.Size = new System.Drawing.Size(120, 22);
			this.lbl4 = CreateLabel(150, "Bezug");
			this.ctl4 = new ComboBox();
			this.ctl4.DropDownStyle = ComboBoxStyle.DropDownList;
			this.ctl4.Items.AddRange(Enum.GetNames(typeof(eModuleReferencTyp)));
			this.ctl4.Location = new System.Drawing.Point(183, 150);
			this.ctl4.Size = new System.Drawing.Size(120, 22);
			this.lbl5 = CreateLabel(180, "Anbauteil");
			this.ctl5 = new CheckBox();
			this.ctl5.Location = new System.Drawing.Point(183, 180);
			this.ctl5.Size = new System.Drawing.Size(22, 22);

			this.SuspendLayout();

			this.uGroupBox.Location = new System.Drawing.Point(14, 14);
			this.uGroupBox.Size = new System.Drawing.Size(330, 220);
			this.uGroupBox.Text = "Modul";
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

			this.Controls.Add(this.uGroupBox);
			this.Name = "PsiModuleElementPage";
			this.Size = new System.Drawing.Size(360, 250);
			this.ResumeLayout(false);
		}
	}
}
