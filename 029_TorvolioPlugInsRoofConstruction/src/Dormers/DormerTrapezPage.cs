/*
 * Edits the pitch of the first roof crease and the CappedWing flag of a DormerBaseProperties
 * object held in Data. UpdateDialogData loads the controls from the data or saves them back. It is
 * guarded by the shared updatingDialogData flag, so values set in code raise no page-changed
 * notice. The pitch editor, typed as a percentage, reports on Leave and the checkbox on
 * CheckedChanged, both through one guarded handler.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.PlugIns.RoofConstruction.Dormers
{
    public class DormerTrapezPage : CyUserDialogPage
    {
        private System.Windows.Forms.Label label2;
        private NumericEditor numGradient;
        private Infragistics.Win.Misc.UltraGroupBox grpCommon;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkCappedWing;
        private IContainer components;

        public DormerTrapezPage()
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
                // Pitch is read from the left section only and saved to both, so after a save the
                // two sides hold the same value; indexing [0] needs at least one crease per
                // section.
                numGradient.Value = dormerProperties.SecLeft.RoofCreases[0].Pitch;
                this.chkCappedWing.Checked = dormerProperties.CappedWing;
                result = UpdateDialogDataResult.DialogUpdated;
            }
            else
            {
                dormerProperties.SecLeft.RoofCreases[0].Pitch = numGradient.Value;
                dormerProperties.SecRight.RoofCreases[0].Pitch = numGradient.Value;
                dormerProperties.CappedWing = this.chkCappedWing.Checked;
                result = UpdateDialogDataResult.DataUpdated;
            }
            updatingDialogData = false;
            return result;
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DormerTrapezPage));
            this.label2 = new System.Windows.Forms.Label();
            this.numGradient = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkCappedWing = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.grpCommon = new Infragistics.Win.Misc.UltraGroupBox();
            ((System.ComponentModel.ISupportInitialize)(this.numGradient)).BeginInit();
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
            // numGradient
            // 
            this.numGradient.BackColor = System.Drawing.Color.Transparent;
            this.numGradient.DecimalPlaces = -4;
            resources.ApplyResources(this.numGradient, "numGradient");
            this.numGradient.MaxValue = 1000D;
            this.numGradient.MinValue = -1000D;
            this.numGradient.Name = "numGradient";
            this.numGradient.Value = 1D;
            this.numGradient.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Percentage;
            this.numGradient.Leave += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // chkCappedWing
            // 
            resources.ApplyResources(this.chkCappedWing, "chkCappedWing");
            this.chkCappedWing.Name = "chkCappedWing";
            this.chkCappedWing.CheckedChanged += new System.EventHandler(this.chkCappedWing_CheckedChanged);
            // 
            // grpCommon
            // 
            this.grpCommon.Controls.Add(this.numGradient);
            this.grpCommon.Controls.Add(this.label2);
            this.grpCommon.Controls.Add(this.chkCappedWing);
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.Name = "grpCommon";
            // 
            // DormerTrapezPage
            // 
            this.Controls.Add(this.grpCommon);
            this.Name = "DormerTrapezPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.numGradient)).EndInit();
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
        /// Forwards to the guarded handler so that loading Checked in UpdateDialogData raises no
        /// notice.
        /// </summary>
        private void chkCappedWing_CheckedChanged(object sender, System.EventArgs e)
        {
            this_DialogPageChanged(sender, e);
        }
    }
}
