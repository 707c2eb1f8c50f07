using System;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.Pages
{
	/// <summary>
	/// Dialog page of a PsiTherm element: moves the values between its properties (Data) and its controls. The controls
	/// stand in group boxes, one row a label and its control.
	/// </summary>
	public abstract class PsiDialogPage : CyUserDialogPage
	{
		private System.ComponentModel.IContainer components = null;

		private UltraGroupBox groupBox;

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

				UpdateDialogDataResult result;
				updatingDialogData = true;
				if (!ExchangeData(updateDialogData))
				{
					result = UpdateDialogDataResult.NoOperation;
				}
				else if (!updateDialogData)
				{
					result = UpdateDialogDataResult.DialogUpdated;
				}
				else
				{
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
		/// Shows the values of the properties in the controls, or with updateDialogData stores the controls' values in the
		/// properties. False (nothing done) when Data is not the properties of this page.
		/// </summary>
		protected abstract bool ExchangeData(bool updateDialogData);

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

		protected static NumericEditor CreateEditor(double min, double max, int decimals, NumericValueType type)
		{
			NumericEditor editor = new NumericEditor();
			editor.MinValue = min;
			editor.MaxValue = max;
			editor.DecimalPlaces = decimals;
			editor.ValueType = type;
			return editor;
		}

		/// <summary>
		/// A drop down list of the names of an enumeration; its selected index is the value.
		/// </summary>
		protected static ComboBox CreateEnumComboBox(Type enumType)
		{
			ComboBox box = new ComboBox();
			box.DropDownStyle = ComboBoxStyle.DropDownList;
			box.Items.AddRange(Enum.GetNames(enumType));
			return box;
		}

		/// <summary>
		/// Adds a group box to the page; the rows added next stand in it.
		/// </summary>
		protected void AddGroupBox(string text, int y, int height)
		{
			this.groupBox = new UltraGroupBox();
			this.groupBox.Location = new System.Drawing.Point(14, y);
			this.groupBox.Size = new System.Drawing.Size(330, height);
			this.groupBox.Text = text;
			this.Controls.Add(this.groupBox);
		}

		/// <summary>
		/// Adds a row of a label and its control below the rows of the last group box.
		/// </summary>
		protected T AddRow<T>(string text, T control) where T : Control
		{
			int y = 30 + 30 * (this.groupBox.Controls.Count / 2);
			UltraLabel label = new UltraLabel();
			label.Location = new System.Drawing.Point(7, y);
			label.Size = new System.Drawing.Size(170, 22);
			label.Text = text;
			control.Location = new System.Drawing.Point(183, y);
			control.Size = new System.Drawing.Size(control is CheckBox ? 22 : 120, 22);
			this.groupBox.Controls.Add(label);
			this.groupBox.Controls.Add(control);
			return control;
		}

		/// <summary>
		/// Names and sizes the page once its group boxes are laid out.
		/// </summary>
		protected void EndLayout(string name, int height)
		{
			this.Name = name;
			this.Size = new System.Drawing.Size(360, height);
			this.ResumeLayout(false);
		}
	}
}
