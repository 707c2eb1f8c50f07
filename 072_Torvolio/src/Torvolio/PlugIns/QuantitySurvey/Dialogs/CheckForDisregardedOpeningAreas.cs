/*
 * A dialog that asks whether opening areas should be disregarded in the quantity survey. A
 * checkbox turns the numeric size editor on and off. On OK, the dialog writes the decision and the
 * size into the shared QuantitySurvey.PrintSelection settings.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.QuantitySurvey.Dialogs
{
	/// <summary>Summary description for CheckForDisregardedOpeningAreas.</summary>
	public class CheckForDisregardedOpeningAreas : CyDialog
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label label1;
		private NumericEditor nmOpeningAreas;
		private CheckBox cbPartialDifference;
		private GroupBox groupBox1;

		/// <summary>Default ctor</summary>
		public CheckForDisregardedOpeningAreas()
		{
			InitializeComponent();
			// The designer leaves the checkbox unchecked, which is the CheckBox default.
			// CheckedChanged does not fire during construction, so the editor has to be disabled
			// here to match that state.
			nmOpeningAreas.Enabled = false;

		}

		/// <summary>
		/// When checked, the flag is cleared and the entered size is passed on. When unchecked, the
		/// flag is set and the size is reset to 0, so no earlier size is kept. Cancel changes neither.
		/// </summary>
		protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
		{
			// The base handler runs first. Any result other than OK leaves PrintSelection
			// untouched.
			base.OnFinishingDialog(sender, e);
			if (e.Result != DialogResult.OK)
				return;
			if (true == cbPartialDifference.Checked)
			{
				QuantitySurvey.PrintSelection.IsOpeningDisregarded = false;
				// The editor is set to a Length value type in InitializeComponent, and its value
				// is stored as a double.
				QuantitySurvey.PrintSelection.DisregardedOpeningSize = (double)nmOpeningAreas.Value;
			} //if
			else
			{
				QuantitySurvey.PrintSelection.IsOpeningDisregarded = true;
				QuantitySurvey.PrintSelection.DisregardedOpeningSize = 0;
			} //else
		}


		/// <summary>
		/// Keeps the size editor enabled only while the checkbox is checked.
		/// </summary>
		private void cbPartialDifference_CheckedChanged(object sender, EventArgs e)
		{
			nmOpeningAreas.Enabled = cbPartialDifference.Checked;
		}
		/// <summary>Clean up any resources being used.</summary>
		protected override void Dispose(bool disposing)
		{
			// InitializeComponent never assigns components, so the null check is needed before it
			// is disposed.
			if (disposing && (components != null))
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		#region Component Designer generated code

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CheckForDisregardedOpeningAreas));
			this.label1 = new System.Windows.Forms.Label();
			this.nmOpeningAreas = new Torvolio.CyGUI.Controls.NumericEditor();
			this.cbPartialDifference = new System.Windows.Forms.CheckBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			((System.ComponentModel.ISupportInitialize)(this.nmOpeningAreas)).BeginInit();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// nmOpeningAreas
			// 
			this.nmOpeningAreas.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.nmOpeningAreas, "nmOpeningAreas");
			this.nmOpeningAreas.Name = "nmOpeningAreas";
			this.nmOpeningAreas.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// cbPartialDifference
			// 
			resources.ApplyResources(this.cbPartialDifference, "cbPartialDifference");
			this.cbPartialDifference.Name = "cbPartialDifference";
			this.cbPartialDifference.UseVisualStyleBackColor = true;
			this.cbPartialDifference.CheckedChanged += new System.EventHandler(this.cbPartialDifference_CheckedChanged);
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.cbPartialDifference);
			this.groupBox1.Controls.Add(this.nmOpeningAreas);
			this.groupBox1.Controls.Add(this.label1);
			resources.ApplyResources(this.groupBox1, "groupBox1");
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.TabStop = false;
			// 
			// CheckForDisregardedOpeningAreas
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.groupBox1);
			this.Name = "CheckForDisregardedOpeningAreas";
			this.Controls.SetChildIndex(this.groupBox1, 0);
			((System.ComponentModel.ISupportInitialize)(this.nmOpeningAreas)).EndInit();
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			this.ResumeLayout(false);

		}

		#endregion
	}
}
