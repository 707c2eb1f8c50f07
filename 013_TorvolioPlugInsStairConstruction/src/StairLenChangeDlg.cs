/*
 * Modal dialog with two labels, a three-item option set and an OK button. The option values are 0,
 * 0.5 and 1, and the third item is preselected. OK only sets DialogResult; the caller reads the
 * choice from the public `opt` control after the dialog closes.
 */
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.PlugIns.StairConstruction {
    /// <summary>
    /// Summary description for StairLenChangeDlg.
    /// </summary>
    public class StairLenChangeDlg : System.Windows.Forms.Form {
        private System.ComponentModel.IContainer components;
        private Infragistics.Win.Misc.UltraLabel ultraLabel2;
        private Infragistics.Win.Misc.UltraLabel ultraLabel1;
        private Infragistics.Win.Misc.UltraButton btnOK;
        /// <summary>
        /// Public so the caller can read the selected item's value after the dialog closes.
        /// </summary>
        public Infragistics.Win.UltraWinEditors.UltraOptionSet opt;

        public StairLenChangeDlg() {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        private void btnOK_Click(object sender, System.EventArgs e) {
            // Setting DialogResult closes a modal form and reports OK to ShowDialog.
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StairLenChangeDlg));
            Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
            this.ultraLabel2 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel1 = new Infragistics.Win.Misc.UltraLabel();
            this.opt = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.btnOK = new Infragistics.Win.Misc.UltraButton();
            ((System.ComponentModel.ISupportInitialize)(this.opt)).BeginInit();
            this.SuspendLayout();
            // 
            // ultraLabel2
            // 
            resources.ApplyResources(this.ultraLabel2, "ultraLabel2");
            this.ultraLabel2.Name = "ultraLabel2";
            // 
            // ultraLabel1
            // 
            resources.ApplyResources(this.ultraLabel1, "ultraLabel1");
            this.ultraLabel1.Name = "ultraLabel1";
            // 
            // opt
            // 
            this.opt.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.opt.CheckedIndex = 2;
            valueListItem1.DataValue = 0;
            resources.ApplyResources(valueListItem1, "valueListItem1");
            valueListItem2.DataValue = 0.5D;
            resources.ApplyResources(valueListItem2, "valueListItem2");
            valueListItem3.DataValue = 1;
            resources.ApplyResources(valueListItem3, "valueListItem3");
            this.opt.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2,
            valueListItem3});
            this.opt.ItemSpacingHorizontal = 8;
            this.opt.ItemSpacingVertical = 8;
            resources.ApplyResources(this.opt, "opt");
            this.opt.Name = "opt";
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // StairLenChangeDlg
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.opt);
            this.Controls.Add(this.ultraLabel2);
            this.Controls.Add(this.ultraLabel1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "StairLenChangeDlg";
            this.ShowIcon = false;
            ((System.ComponentModel.ISupportInitialize)(this.opt)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
