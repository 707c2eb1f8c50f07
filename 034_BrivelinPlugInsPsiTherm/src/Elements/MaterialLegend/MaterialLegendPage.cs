using System;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.MaterialLegend
{
	/// <summary>
	/// Dialog page of the material legend: height of its texts, symbol width and row distance.
	/// </summary>
	public class MaterialLegendPage : CyUserDialogPage
	{
		private System.ComponentModel.IContainer components = null;

		private UltraGroupBox uGroupBoxText;
		private UltraLabel lblTextHeight;
		private NumericEditor numericEditorTextHeight;
		private UltraLabel lblSymbolWidth;
		private NumericEditor numericEditorSymbolWidth;
		private UltraLabel lblRowDistance;
		private NumericEditor numericEditorRowDistance;

		public MaterialLegendPage()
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

				MaterialLegendProperties props = Data as MaterialLegendProperties;
				if (props == null)
				{
					return UpdateDialogDataResult.NoOperation;
				}

				UpdateDialogDataResult result;
				updatingDialogData = true;
				if (!updateDialogData)
				{
					numericEditorTextHeight.Value = props.TextHeight;
					numericEditorSymbolWidth.Value = props.SymbolWidth;
					numericEditorRowDistance.Value = props.RowDistance;
					result = UpdateDialogDataResult.DialogUpdated;
				}
				else
				{
					props.TextHeight = numericEditorTextHeight.Value;
					props.SymbolWidth = numericEditorSymbolWidth.Value;
					props.RowDistance = numericEditorRowDistance.Value;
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

		private static NumericEditor CreateEditor(int y)
		{
			NumericEditor editor = new NumericEditor();
			editor.Location = new System.Drawing.Point(183, y);
			editor.Size = new System.Drawing.Size(120, 22);
			editor.MinValue = 0.001;
			editor.MaxValue = 10;
			editor.DecimalPlaces = 3;
			editor.ValueType = NumericValueType.Length;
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
			this.uGroupBoxText = new UltraGroupBox();
			this.lblTextHeight = CreateLabel(30, "Texthöhe");
			this.numericEditorTextHeight = CreateEditor(30);
			this.lblSymbolWidth = CreateLabel(60, "Symbolbreite");
			this.numericEditorSymbolWidth = CreateEditor(60);
			this.lblRowDistance = CreateLabel(90, "Zeilenabstand");
			this.numericEditorRowDistance = CreateEditor(90);

			this.SuspendLayout();

			this.uGroupBoxText.Location = new System.Drawing.Point(14, 14);
			this.uGroupBoxText.Size = new System.Drawing.Size(330, 125);
			this.uGroupBoxText.Text = "Materiallegende";
			this.uGroupBoxText.Controls.Add(this.lblTextHeight);
			this.uGroupBoxText.Controls.Add(this.numericEditorTextHeight);
			this.uGroupBoxText.Controls.Add(this.lblSymbolWidth);
			this.uGroupBoxText.Controls.Add(this.numericEditorSymbolWidth);
			this.uGroupBoxText.Controls.Add(this.lblRowDistance);
			this.uGroupBoxText.Controls.Add(this.numericEditorRowDistance);

			this.Controls.Add(this.uGroupBoxText);
			this.Name = "MaterialLegendPage";
			this.Size = new System.Drawing.Size(360, 160);
			this.ResumeLayout(false);
		}
	}
}
