/*
 * Edits a fixed width on the first roof crease and the CappedWing flag of a DormerBaseProperties
 * object held in Data. UpdateDialogData loads the controls from the data or saves them back. It is
 * guarded by the shared updatingDialogData flag, so control changes made in code raise no
 * page-changed notice. The width editor reports on Leave and the checkbox on CheckedChanged, both
 * through the same guarded handler.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.PlugIns.RoofConstruction.Dormers
{
    public class DormerEyebrowPage : CyUserDialogPage
    {
        private System.Windows.Forms.Label label2;
        private Infragistics.Win.Misc.UltraGroupBox grpCommon;
        private NumericEditor numWidth;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkCappedWing;
        private IContainer components;

        public DormerEyebrowPage()
            : base()
        {
            this.InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData == true) return UpdateDialogDataResult.Skipped;
            updatingDialogData = true;
            DormerBaseProperties dormerProperties = (Data as DormerBaseProperties);
            if (dormerProperties == null)
            {
                updatingDialogData = false;
                return UpdateDialogDataResult.CanceledDataError;
            }
            UpdateDialogDataResult result;
            if (updateDialogData == false)
            {
                // The width is read from the left section only; saving writes it to both sections,
                // so a different right-hand value is overwritten on the next save.
                numWidth.Value = dormerProperties.SecLeft.RoofCreases[0].FixWidth;
                this.chkCappedWing.Checked = dormerProperties.CappedWing;
                result = UpdateDialogDataResult.DialogUpdated;
            }
            else
            {
                dormerProperties.SecLeft.RoofCreases[0].FixWidth = numWidth.Value;
                dormerProperties.SecRight.RoofCreases[0].FixWidth = numWidth.Value;
                dormerProperties.CappedWing = this.chkCappedWing.Checked;
                result = UpdateDialogDataResult.DataUpdated;
            }
            updatingDialogData = false;
            return result;
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DormerEyebrowPage));
            this.label2 = new System.Windows.Forms.Label();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkCappedWing = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.grpCommon = new Infragistics.Win.Misc.UltraGroupBox();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).BeginInit();
            this.grpCommon.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            this.numWidth.DecimalPlaces = -4;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.MaxValue = 1000D;
            this.numWidth.MinValue = -1000D;
            this.numWidth.Name = "numWidth";
            this.numWidth.Value = 1D;
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.PositiveNumber;
            this.numWidth.Leave += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // chkCappedWing
            // 
            resources.ApplyResources(this.chkCappedWing, "chkCappedWing");
            this.chkCappedWing.Name = "chkCappedWing";
            this.chkCappedWing.CheckedChanged += new System.EventHandler(this.chkCappedWing_CheckedChanged);
            // 
            // grpCommon
            // 
            this.grpCommon.Controls.Add(this.numWidth);
            this.grpCommon.Controls.Add(this.label2);
            this.grpCommon.Controls.Add(this.chkCappedWing);
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.Name = "grpCommon";
            // 
            // DormerEyebrowPage
            // 
            this.Controls.Add(this.grpCommon);
            this.Name = "DormerEyebrowPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).EndInit();
            this.grpCommon.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        private void this_DialogPageChanged(object sender, System.EventArgs e)
        {
            if (updatingDialogData == true) return;
            this.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Routed through the guard so that loading Checked in UpdateDialogData does not count as a
        /// user edit.
        /// </summary>
        private void chkCappedWing_CheckedChanged(object sender, System.EventArgs e)
        {
            this_DialogPageChanged(sender, e);
        }
    }
}
