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
	/// Dialog page of the outline of a PsiTherm shape: line colour and width.
	/// </summary>
	public class Shape2DPage : CyUserDialogPage
	{
		private System.ComponentModel.IContainer components = null;

		private UltraGroupBox uGroupBox;
		private UltraLabel lbl0;
		private ColorSelector ctl0;
		private UltraLabel lbl1;
		private NumericEditor ctl1;

		public Shape2DPage()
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

				Shape2DProperties props = Data as Shape2DProperties;
				if (props == null)
				{
					return UpdateDialogDataResult.NoOperation;
				}

				UpdateDialogDataResult result;
				updatingDialogData = true;
				if (!updateDialogData)
				{
					ctl0.Color = props.LineProps.LineColor;
					ctl1.Value = props.LineProps.Width;
					result = UpdateDialogDataResult.DialogUpdated;
				}
				else
				{
					props.LineProps.LineColor = ctl0.Color;
					props.LineProps.Width = (float)ctl1.Value;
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
			this.lbl0 = CreateLabel(30, "Linienfarbe");
			this.ctl0 = new ColorSelector();
			this.ctl0.Location = new System.Drawing.Point(183, 30);
			this.ctl0.Size = new System.Drawing.Size(120, 22);
			this.lbl1 = CreateLabel(60, "Linienbreite");
			this.ctl1 = CreateEditor(60, 0, 10, 2, NumericValueType.Common);

			this.SuspendLayout();

			this.uGroupBox.Location = new System.Drawing.Point(14, 14);
			this.uGroupBox.Size = new System.Drawing.Size(330, 100);
			this.uGroupBox.Text = "Umriss";
			this.uGroupBox.Controls.Add(this.lbl0);
			this.uGroupBox.Controls.Add(this.ctl0);
			this.uGroupBox.Controls.Add(this.lbl1);
			this.uGroupBox.Controls.Add(this.ctl1);

			this.Controls.Add(this.uGroupBox);
			this.Name = "Shape2DPage";
			this.Size = new System.Drawing.Size(360, 130);
			this.ResumeLayout(false);
		}
	}
}
