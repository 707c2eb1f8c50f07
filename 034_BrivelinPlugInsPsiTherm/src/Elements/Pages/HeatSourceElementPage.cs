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
	/// Dialog page of a heat source: its temperature.
	/// </summary>
	public class HeatSourceElementPage : CyUserDialogPage
	{
		private System.ComponentModel.IContainer components = null;

		private UltraGroupBox uGroupBox;
		private UltraLabel lbl0;
		private NumericEditor ctl0;

		public HeatSourceElementPage()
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

				HeatSourceProperties props = Data as HeatSourceProperties;
				if (props == null)
				{
					return UpdateDialogDataResult.NoOperation;
				}

				UpdateDialogDataResult result;
				updatingDialogData = true;
				if (!updateDialogData)
				{
					ctl0.Value = props.Temperature;
					result = UpdateDialogDataResult.DialogUpdated;
				}
				else
				{
					props.Temperature = ctl0.Value;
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
			this.lbl0 = CreateLabel(30, "Temperatur [°C]");
			this.ctl0 = CreateEditor(30, -100, 1000, 1, NumericValueType.Common);

			this.SuspendLayout();

			this.uGroupBox.Location = new System.Drawing.Point(14, 14);
			this.uGroupBox.Size = new System.Drawing.Size(330, 70);
			this.uGroupBox.Text = "Wärmequelle";
			this.uGroupBox.Controls.Add(this.lbl0);
			this.uGroupBox.Controls.Add(this.ctl0);

			this.Controls.Add(this.uGroupBox);
			this.Name = "HeatSourceElementPage";
			this.Size = new System.Drawing.Size(360, 100);
			this.ResumeLayout(false);
		}
	}
}
