/*
 * Designer half of CancelDialog: a fixed, topmost dialog with no control box, icon or taskbar
 * entry, holding a loading label and a Cancel button, with its click and closing handlers wired.
 */
namespace Torvolio.PlugIns.Converter.Online3DObjects
{
    partial class CancelDialog
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CancelDialog));
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblLoadingText = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblLoadingText
            // 
            resources.ApplyResources(this.lblLoadingText, "lblLoadingText");
            this.lblLoadingText.Name = "lblLoadingText";
            // 
            // CancelDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ControlBox = false;
            this.Controls.Add(this.lblLoadingText);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CancelDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.CancelDialog_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.CancelDialog_FormClosed);
            this.ResumeLayout(false);
        }
        #endregion

        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblLoadingText;
    }
}
