/*
 * Shows a read-only, resizable text report listing the imported file name and each warning
 * collected by the import context.
 */
using System;
using System.Text;
using System.Windows.Forms;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using DoorDialogs;

namespace Torvolio.PlugIns.AcpLoader
{
	/// <summary>
	/// The dialog displayed when the ACP Loader is finished.
	/// </summary>
	public class WarningsDialog : CyDialog
	{
		#region Constructor

		/// <summary>
		/// Initializes a new instance of the WarningsDialog class.
		/// </summary>
		public WarningsDialog() : base()
		{
			InitializeComponent();
		}

		#endregion

		#region Protected methods

		/// <summary>
		/// Raises the InitDialog event.
		/// </summary>
		/// <param name="sender">Event source.</param>
		/// <param name="e">Event data.</param>
		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			// The report is built only after base initialization has run.
			base.OnInitDialog(sender, e);
			InitReport();
		}

		#endregion

		#region Private methods

		private void InitReport()
		{
			ImportContext impData = Data as ImportContext;
			if (impData == null)
			{
				// Without an ImportContext only a fixed error text is shown.
				this.txtReport.Text = "Internal error.";
				return;
			}

			// Report layout is a heading and line break, the file name, a blank line, then each
			// warning followed by a blank line; two warnings give six lines after the heading.
			StringBuilder sb = new StringBuilder(ResourceHelper.GetString("strWarningsImportFile"));
			sb.Append(System.Environment.NewLine);
			sb.AppendLine(impData.FileName);
			sb.AppendLine();

			foreach (string warning in impData.Warnings)
			{
				sb.AppendLine(warning);
				sb.AppendLine();
			}

			this.txtReport.Text = sb.ToString();
		}

		private void InitializeComponent()
		{
			var resources = new System.ComponentModel.ComponentResourceManager(typeof(WarningsDialog));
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
			// WarningsDialog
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

		private System.Windows.Forms.TextBox txtReport;
		#endregion
	}
}
