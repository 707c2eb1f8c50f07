using System;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of a heat area (super element): mesh density, hole, window and drawing priority.
	/// </summary>
	public class SuperElementPage : CyUserDialogPage
	{
		private System.ComponentModel.IContainer components = null;

		private UltraGroupBox uGroupBox;
		private UltraLabel lbl0;
		private ComboBox ctl0;
		private UltraLabel lbl1;
		private CheckBox ctl1;
		private UltraLabel lbl2;
		private CheckBox ctl2;
		private UltraLabel lbl3;
		private NumericEditor ctl3;

		public SuperElementPage()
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

				SuperElementBaseProperties props = Data as SuperElementBaseProperties;
				if (props == null)
				{
					return UpdateDialogDataResult.NoOperation;
				}

				UpdateDialogDataResult result;
				updatingDialogData = true;
				if (!updateDialogData)
				{
					ctl0.SelectedIndex = (int)props.MeshDensity;
					ctl1.Checked = props.IsHole;
					ctl2.Checked = props.IsWindow4108;
					ctl3.Value = props.DrawingPriority;
					result = UpdateDialogDataResult.DialogUpdated;
				}
				else
				{
					props.MeshDensity = (eSuperEleMeshDensity)ctl0.SelectedIndex;
					props.IsHole = ctl1.Checked;
					props.IsWindow4108 = ctl2.Checked;
					props.DrawingPriority = (int)Math.Round(ctl3.Value);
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
			this.lbl0 = CreateLabel(30, "Netzdichte");
			this.ctl0 = new ComboBox();
			this.ctl0.DropDownStyle = ComboBoxStyle.DropDownList;
			this.ctl0.Items.AddRange(Enum.GetNames(typeof(eSuperEleMeshDensity)));
			this.ctl0.Location = new System.Drawing.Point(183, 30);
			this.ctl0.Size = new System.Drawing.Size(120, 22);
			this.lbl1 = CreateLabel(60, "Aussparung");
			this.ctl1 = new CheckBox();
			this.ctl1.Location = new System.Drawing.Point(183, 60);
			this.ctl1.Size = new System.Drawing.Size(22, 22);
			this.lbl2 = CreateLabel(90, "Fenster (DIN 4108)");
			this.ctl2 = new CheckBox();
			this.ctl2.Location = new System.Drawing.Point(183, 90);
			this.ctl2.Size = new System.Drawing.Size(22, 22);
			this.lbl3 = CreateLabel(120, "Zeichenreihenfolge");
			this.ctl3 = CreateEditor(120, -1000, 1000, 0, NumericValueType.Common);

			this.SuspendLayout();

			this.uGroupBox.Location = new System.Drawing.Point(14, 14);
			this.uGroupBox.Size = new System.Drawing.Size(330, 160);
			this.uGroupBox.Text = "Wärmebereich";
			this.uGroupBox.Controls.Add(this.lbl0);
			this.uGroupBox.Controls.Add(this.ctl0);
			this.uGroupBox.Controls.Add(this.lbl1);
			this.uGroupBox.Controls.Add(this.ctl1);
			this.uGroupBox.Controls.Add(this.lbl2);
			this.uGroupBox.Controls.Add(this.ctl2);
			this.uGroupBox.Controls.Add(this.lbl3);
			this.uGroupBox.Controls.Add(this.ctl3);

			this.Controls.Add(this.uGroupBox);
			this.Name = "SuperElementPage";
			this.Size = new System.Drawing.Size(360, 190);
			this.ResumeLayout(false);
		}
	}
}
