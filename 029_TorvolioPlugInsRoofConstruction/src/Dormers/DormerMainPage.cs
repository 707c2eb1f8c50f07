/*
 * Edits the overall placement and size of a dormer held as DormerBaseProperties in Data: width,
 * optional top width, local X/Y position, and an eaves break with side overhang. UpdateDialogData
 * either loads these into the controls or saves them back, then applies the top-width rule in both
 * directions. Controls report edits through one guarded handler, which also keeps the
 * side-overhang group enabled in step with the eaves-break checkbox. The updatingDialogData flag
 * suppresses those notices while values are being set in code.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.PlugIns.RoofConstruction.Dormers
{
    public class DormerMainPage : CyUserDialogPage
    {
        private System.Windows.Forms.Label label1;
        private NumericEditor numWidth;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private NumericEditor numDisX;
        private NumericEditor numDisY;
        private NumericEditor numWidthTop;
        private Infragistics.Win.Misc.UltraGroupBox grpCommon;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkWidthOnTop;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkEavesBreak;
        private Infragistics.Win.Misc.UltraGroupBox boxEavesBreak;
        private System.Windows.Forms.Label lblSideOverhang;
        private NumericEditor numSideOverhang;
        private System.Windows.Forms.Label lblEavesBreak;
        private IContainer components;

        public DormerMainPage()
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

            this.lblEavesBreak.Visible = true;
            this.chkEavesBreak.Visible = true;
            this.boxEavesBreak.Visible = true;

            UpdateDialogDataResult result;
            if (updateDialogData == false)
            {
                // The top-width controls start disabled and are enabled only for Trapez and Vogen
                // dormers; the save path keeps whatever state the last load left.
                this.chkWidthOnTop.Enabled = false;
                this.numWidthTop.Enabled = false;

                if (dormerProperties.Typ == eDormerTypes.Trapez || dormerProperties.Typ == eDormerTypes.Vogen)
                {
                    this.chkWidthOnTop.Enabled = true;
                    this.numWidthTop.Enabled = true;
                }
                // In Windows Forms, Visible reads back false while any parent is hidden, so these
                // eaves-break fields are only exchanged while the page is shown.
                if (this.chkEavesBreak.Visible == true)
                {
                    this.chkEavesBreak.Checked = dormerProperties.EavesBreak;
                    this.boxEavesBreak.Enabled = this.chkEavesBreak.Checked;
                    this.numSideOverhang.Value = dormerProperties.SideOverhang;
                }

                this.numWidth.Value = dormerProperties.Width;
                this.chkWidthOnTop.Checked = dormerProperties.WithWidthTop;
                this.numWidthTop.Value = dormerProperties.WidthTop;
                this.numDisX.Value = dormerProperties.LocalPosition.x;
                this.numDisY.Value = dormerProperties.LocalPosition.y;
                result = UpdateDialogDataResult.DialogUpdated;
            }
            else
            {
                dormerProperties.Width = this.numWidth.Value;
                dormerProperties.WithWidthTop = this.chkWidthOnTop.Checked;
                // With the checkbox cleared, WidthTop keeps its stored value instead of taking the
                // editor's.
                if (dormerProperties.WithWidthTop == true) dormerProperties.WidthTop = this.numWidthTop.Value;
                dormerProperties.LocalPosition.x = this.numDisX.Value;
                dormerProperties.LocalPosition.y = this.numDisY.Value;
                if (this.chkEavesBreak.Visible == true)
                {
                    dormerProperties.EavesBreak = this.chkEavesBreak.Checked;
                    // Side overhang is saved only with the eaves break on; otherwise the stored
                    // overhang is left as it was.
                    if (dormerProperties.EavesBreak == true)
                    {
                        dormerProperties.SideOverhang = this.numSideOverhang.Value;
                    }
                }
                result = UpdateDialogDataResult.DataUpdated;
            }

            // Runs after either direction: the top-width editor follows WithWidthTop, and the top
            // width is capped at the full width, so Width 2.0 with WidthTop 2.5 leaves WidthTop at
            // 2.0. On a load this changes the data, not the editor that was already filled.
            if (this.chkWidthOnTop.Enabled == true)
            {
                this.numWidthTop.Enabled = dormerProperties.WithWidthTop;
                if (dormerProperties.WithWidthTop == true && dormerProperties.WidthTop > dormerProperties.Width) dormerProperties.WidthTop = dormerProperties.Width;
            }

            updatingDialogData = false;
            return result;
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DormerMainPage));
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label1 = new System.Windows.Forms.Label();
            this.numDisX = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDisY = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.numWidthTop = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpCommon = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblEavesBreak = new System.Windows.Forms.Label();
            this.chkEavesBreak = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.boxEavesBreak = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblSideOverhang = new System.Windows.Forms.Label();
            this.numSideOverhang = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkWidthOnTop = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDisX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDisY)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidthTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).BeginInit();
            this.grpCommon.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxEavesBreak)).BeginInit();
            this.boxEavesBreak.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSideOverhang)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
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
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numWidth.Leave += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // numDisX
            // 
            this.numDisX.BackColor = System.Drawing.Color.Transparent;
            this.numDisX.DecimalPlaces = -4;
            resources.ApplyResources(this.numDisX, "numDisX");
            this.numDisX.MaxValue = 1000D;
            this.numDisX.MinValue = -1000D;
            this.numDisX.Name = "numDisX";
            this.numDisX.Value = 1D;
            this.numDisX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numDisX.Leave += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // numDisY
            // 
            this.numDisY.BackColor = System.Drawing.Color.Transparent;
            this.numDisY.DecimalPlaces = -4;
            resources.ApplyResources(this.numDisY, "numDisY");
            this.numDisY.MaxValue = 1000D;
            this.numDisY.MinValue = -1000D;
            this.numDisY.Name = "numDisY";
            this.numDisY.Value = 1D;
            this.numDisY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numDisY.Leave += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // numWidthTop
            // 
            this.numWidthTop.BackColor = System.Drawing.Color.Transparent;
            this.numWidthTop.DecimalPlaces = -4;
            resources.ApplyResources(this.numWidthTop, "numWidthTop");
            this.numWidthTop.MaxValue = 1000D;
            this.numWidthTop.MinValue = -1000D;
            this.numWidthTop.Name = "numWidthTop";
            this.numWidthTop.Value = 1D;
            this.numWidthTop.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numWidthTop.Leave += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // grpCommon
            // 
            this.grpCommon.Controls.Add(this.lblEavesBreak);
            this.grpCommon.Controls.Add(this.chkEavesBreak);
            this.grpCommon.Controls.Add(this.boxEavesBreak);
            this.grpCommon.Controls.Add(this.chkWidthOnTop);
            this.grpCommon.Controls.Add(this.label3);
            this.grpCommon.Controls.Add(this.label2);
            this.grpCommon.Controls.Add(this.numDisY);
            this.grpCommon.Controls.Add(this.numDisX);
            this.grpCommon.Controls.Add(this.label1);
            this.grpCommon.Controls.Add(this.numWidth);
            this.grpCommon.Controls.Add(this.numWidthTop);
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.Name = "grpCommon";
            // 
            // lblEavesBreak
            // 
            resources.ApplyResources(this.lblEavesBreak, "lblEavesBreak");
            this.lblEavesBreak.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblEavesBreak.Name = "lblEavesBreak";
            // 
            // chkEavesBreak
            // 
            resources.ApplyResources(this.chkEavesBreak, "chkEavesBreak");
            this.chkEavesBreak.Name = "chkEavesBreak";
            this.chkEavesBreak.CheckedChanged += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // boxEavesBreak
            // 
            this.boxEavesBreak.Controls.Add(this.lblSideOverhang);
            this.boxEavesBreak.Controls.Add(this.numSideOverhang);
            resources.ApplyResources(this.boxEavesBreak, "boxEavesBreak");
            this.boxEavesBreak.Name = "boxEavesBreak";
            // 
            // lblSideOverhang
            // 
            resources.ApplyResources(this.lblSideOverhang, "lblSideOverhang");
            this.lblSideOverhang.Name = "lblSideOverhang";
            // 
            // numSideOverhang
            // 
            this.numSideOverhang.BackColor = System.Drawing.Color.Transparent;
            this.numSideOverhang.DecimalPlaces = -4;
            resources.ApplyResources(this.numSideOverhang, "numSideOverhang");
            this.numSideOverhang.MaxValue = 1000D;
            this.numSideOverhang.MinValue = -1000D;
            this.numSideOverhang.Name = "numSideOverhang";
            this.numSideOverhang.Value = 1D;
            this.numSideOverhang.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numSideOverhang.ValueChanged += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // chkWidthOnTop
            // 
            resources.ApplyResources(this.chkWidthOnTop, "chkWidthOnTop");
            this.chkWidthOnTop.Name = "chkWidthOnTop";
            this.chkWidthOnTop.CheckedChanged += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // DormerMainPage
            // 
            this.Controls.Add(this.grpCommon);
            this.Name = "DormerMainPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDisX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDisY)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidthTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).EndInit();
            this.grpCommon.ResumeLayout(false);
            this.grpCommon.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxEavesBreak)).EndInit();
            this.boxEavesBreak.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numSideOverhang)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }

        private void this_DialogPageChanged(object sender, System.EventArgs e)
        {
            if (updatingDialogData == true) return;
            // Toggling the checkbox enables or disables the side-overhang group to match.
            if (sender == this.chkEavesBreak) this.boxEavesBreak.Enabled = this.chkEavesBreak.Checked;
            this.OnDialogPageChanged(sender, e);
        }
    }
}
