/*
 * Offers a choice between two options whose texts come from localized resources, and reports the
 * answer through RemoveOpenings. InitializeComponent builds the option set with the second item
 * preselected. The constructor then hides the base dialog's cancel button, and callers read
 * RemoveOpenings after the dialog has been shown.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Brivelin.CyAEC.Resources;
using Brivelin.CyCore.Sections;
using Brivelin.CyGUI.Base;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

namespace Brivelin.CyAEC.Elements.Openings {
	public class RemoveOrMoveOpeningsDialog : CyDialog	{
		private IContainer components;
		private UltraOptionSet optChangeWindows;
		private Label lblChangeWindows;


		public RemoveOrMoveOpeningsDialog() {
			InitializeComponent();
			base.CancelBtnVisible = false;
		}

		protected override void Dispose(bool disposing) {
			if (disposing && (components != null))
				components.Dispose();

			base.Dispose(disposing);
		}

		/// <summary>
		/// True only for index 0. The preselected index 1, or -1 when nothing is checked, both give
		/// false.
		/// </summary>
		internal bool RemoveOpenings {
			get { return optChangeWindows.CheckedIndex == 0; }
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
            Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RemoveOrMoveOpeningsDialog));
            Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
            this.optChangeWindows = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.lblChangeWindows = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.optChangeWindows)).BeginInit();
            this.SuspendLayout();
            // 
            // optChangeWindows
            // 
            this.optChangeWindows.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            this.optChangeWindows.CheckedIndex = 1;
            valueListItem1.DataValue = "Default Item";
            resources.ApplyResources(valueListItem1, "valueListItem1");
            valueListItem1.ForceApplyResources = "";
            valueListItem2.CheckState = System.Windows.Forms.CheckState.Checked;
            valueListItem2.DataValue = "ValueListItem1";
            resources.ApplyResources(valueListItem2, "valueListItem2");
            valueListItem2.ForceApplyResources = "";
            this.optChangeWindows.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2});
            this.optChangeWindows.ItemSpacingVertical = 12;
            resources.ApplyResources(this.optChangeWindows, "optChangeWindows");
            this.optChangeWindows.Name = "optChangeWindows";
            // 
            // lblChangeWindows
            // 
            resources.ApplyResources(this.lblChangeWindows, "lblChangeWindowa");
            this.lblChangeWindows.Name = "lblChangeWindowa";
            // 
            // RemoveOrMoveOpeningsDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblChangeWindows);
            this.Controls.Add(this.optChangeWindows);
            this.Name = "RemoveOrMoveOpeningsDialog";
            this.Controls.SetChildIndex(this.optChangeWindows, 0);
            this.Controls.SetChildIndex(this.lblChangeWindows, 0);
            ((System.ComponentModel.ISupportInitialize)(this.optChangeWindows)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion
	}
}
