/*
 * Informs the user about minimizing and offers a checkbox to suppress the message next time. The
 * constructor builds the designer controls and hides the base dialog's cancel button. ShowAgain
 * reports the inverse of the checkbox, which starts checked.
 */
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyMath;
using Torvolio.CyGUI.Base;


namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// Summary for MinimizeInfoDialog.
	/// </summary>
	public class MinimizeInfoDialog : CyBaseDialog
	{
		bool m_setCenter = false;

		#region "DLG - Events"
		private System.Windows.Forms.Label lblMinimizeMessage;
		private System.Windows.Forms.GroupBox grpMinimizeInfo;
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.Windows.Forms.CheckBox chkHideDialog;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public MinimizeInfoDialog()
		{
			InitializeComponent();
			// Set after InitializeComponent, so the designer setup cannot turn the cancel button
			// back on.
			CancelBtnVisible = false;
		}

		void OnFinishedDialog( object sender, CyFinishDialogEventArgs e)
		{

		}

		#endregion "DLG - Events"

		public bool ShowAgain
		{
			// chkHideDialog starts checked in InitializeComponent, so this stays false unless the
			// user unchecks the box.
			get { return !chkHideDialog.Checked; }
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if( disposing )
			{
				// components may still be null here, so the check guards the Dispose call.
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MinimizeInfoDialog));
			this.lblMinimizeMessage = new System.Windows.Forms.Label();
			this.grpMinimizeInfo = new System.Windows.Forms.GroupBox();
			this.chkHideDialog = new System.Windows.Forms.CheckBox();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.grpMinimizeInfo.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
			this.SuspendLayout();
			// 
			// lblMinimizeMessage
			// 
			resources.ApplyResources(this.lblMinimizeMessage, "lblMinimizeMessage");
			this.lblMinimizeMessage.Name = "lblMinimizeMessage";
			// 
			// grpMinimizeInfo
			// 
			this.grpMinimizeInfo.Controls.Add(this.chkHideDialog);
			this.grpMinimizeInfo.Controls.Add(this.pictureBox1);
			this.grpMinimizeInfo.Controls.Add(this.lblMinimizeMessage);
			resources.ApplyResources(this.grpMinimizeInfo, "grpMinimizeInfo");
			this.grpMinimizeInfo.Name = "grpMinimizeInfo";
			this.grpMinimizeInfo.TabStop = false;
			// 
			// chkHideDialog
			// 
			resources.ApplyResources(this.chkHideDialog, "chkHideDialog");
			this.chkHideDialog.Checked = true;
			this.chkHideDialog.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkHideDialog.Name = "chkHideDialog";
			this.chkHideDialog.UseVisualStyleBackColor = true;
			// 
			// pictureBox1
			// 
			resources.ApplyResources(this.pictureBox1, "pictureBox1");
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.TabStop = false;
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.grpMinimizeInfo);
			this.Name = "MinimizeInfoDialog";
			this.FinishedDialog += new CyFinishDialogEventHandler(this.OnFinishedDialog);
			this.Controls.SetChildIndex(this.grpMinimizeInfo, 0);
			this.grpMinimizeInfo.ResumeLayout(false);
			this.grpMinimizeInfo.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion
	}
}
