/*
 * Creates the read-only report text box and makes the dialog resizable.
 */
using System.Windows.Forms;

namespace Brivelin.PlugIns.AcpLoader
{
	partial class WarningsDialog
	{
		void InitializeComponent()
		{
			global::System.ComponentModel.ComponentResourceManager resources = new global::System.ComponentModel.ComponentResourceManager(typeof(WarningsDialog));
			this.txtReport = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// txtReport
			// 
			resources.ApplyResources(this.txtReport, "txtReport");
			this.txtReport.BackColor = System.Drawing.SystemColors.Window;
			this.txtReport.Name = "txtReport";
			this.txtReport.ReadOnly = true;
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.txtReport);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
			this.Name = "WarningsDialog";
			this.ShowIcon = false;
			this.Controls.SetChildIndex(this.txtReport, 0);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		TextBox txtReport;
	}
}
