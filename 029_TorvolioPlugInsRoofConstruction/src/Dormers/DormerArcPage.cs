/*
 * Binds three numeric editors to the first roof crease and a top-level value of a
 * DormerBaseProperties object held in Data. The flag passed to UpdateDialogData decides the
 * direction: values are copied into the controls or back into the data. Reads use the left section
 * only, while writes mirror each value onto both the left and right sections so the two stay
 * equal. Editors report edits on Leave through a handler that stays silent while an update is
 * running, and the Load handler places the editors onto the sketch.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.PlugIns.RoofConstruction.Dormers
{
    public class DormerArcPage : CyUserDialogPage
    {
        private Infragistics.Win.Misc.UltraGroupBox grpCommon;
        private System.Windows.Forms.Label lblHog;
        private NumericEditor numHog;
        private NumericEditor numEavesOverhang;
        private NumericEditor numEavesLevel;
        private System.Windows.Forms.Label lblEavesOverhang;
        private System.Windows.Forms.Label lblEavesLevel;
        private Torvolio.CyGUI.Sketches.SketchStatic sketchStatic;
        private IContainer components;

        public DormerArcPage()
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

        /// <summary>
        /// False copies data into the editors and returns DialogUpdated; true copies editors into
        /// data and returns DataUpdated. The shared flag makes a nested call return Skipped and is
        /// cleared on every exit, so control values set here raise no page-changed notice.
        /// </summary>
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
                // Indexing [0] requires each section to hold at least one roof crease.
                numEavesLevel.Value = dormerProperties.SecLeft.RoofCreases[0].Height;
                numEavesOverhang.Value = dormerProperties.SecLeft.RoofCreases[0].Projection;
                numHog.Value = dormerProperties.Prick;
                result = UpdateDialogDataResult.DialogUpdated;
            }
            else
            {
                dormerProperties.Prick = numHog.Value;
                dormerProperties.SecLeft.RoofCreases[0].Projection = numEavesOverhang.Value;
                dormerProperties.SecRight.RoofCreases[0].Projection = numEavesOverhang.Value;
                // The eaves-level editor feeds both Height and EavesHeight, so one entry of 3.0
                // sets all four of these fields on the two sections to 3.0.
                dormerProperties.SecLeft.RoofCreases[0].Height = numEavesLevel.Value;
                dormerProperties.SecRight.RoofCreases[0].Height = numEavesLevel.Value;
                dormerProperties.SecRight.RoofCreases[0].EavesHeight = numEavesLevel.Value;
                dormerProperties.SecLeft.RoofCreases[0].EavesHeight = numEavesLevel.Value;
                result = UpdateDialogDataResult.DataUpdated;
            }
            updatingDialogData = false;
            return result;
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DormerArcPage));
            this.grpCommon = new Infragistics.Win.Misc.UltraGroupBox();
            this.numHog = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numEavesOverhang = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numEavesLevel = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHog = new System.Windows.Forms.Label();
            this.lblEavesOverhang = new System.Windows.Forms.Label();
            this.lblEavesLevel = new System.Windows.Forms.Label();
            this.sketchStatic = new Torvolio.CyGUI.Sketches.SketchStatic();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).BeginInit();
            this.grpCommon.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numHog)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numEavesOverhang)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numEavesLevel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.sketchStatic)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpCommon
            // 
            this.grpCommon.Controls.Add(this.numHog);
            this.grpCommon.Controls.Add(this.numEavesOverhang);
            this.grpCommon.Controls.Add(this.numEavesLevel);
            this.grpCommon.Controls.Add(this.lblHog);
            this.grpCommon.Controls.Add(this.lblEavesOverhang);
            this.grpCommon.Controls.Add(this.lblEavesLevel);
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.Name = "grpCommon";
            // 
            // numHog
            // 
            this.numHog.BackColor = System.Drawing.Color.Transparent;
            this.numHog.DecimalPlaces = -4;
            resources.ApplyResources(this.numHog, "numHog");
            this.numHog.MaxValue = 1000D;
            this.numHog.MinValue = -1000D;
            this.numHog.Name = "numHog";
            this.numHog.Value = 1D;
            this.numHog.ValueType = Torvolio.CyGUI.Controls.NumericValueType.PositiveNumber;
            this.numHog.Leave += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // numEavesOverhang
            // 
            this.numEavesOverhang.BackColor = System.Drawing.Color.Transparent;
            this.numEavesOverhang.DecimalPlaces = -4;
            resources.ApplyResources(this.numEavesOverhang, "numEavesOverhang");
            this.numEavesOverhang.MaxValue = 1000D;
            this.numEavesOverhang.MinValue = -1000D;
            this.numEavesOverhang.Name = "numEavesOverhang";
            this.numEavesOverhang.Value = 1D;
            this.numEavesOverhang.ValueType = Torvolio.CyGUI.Controls.NumericValueType.PositiveNumber;
            this.numEavesOverhang.Leave += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // numEavesLevel
            // 
            this.numEavesLevel.BackColor = System.Drawing.Color.Transparent;
            this.numEavesLevel.DecimalPlaces = -4;
            resources.ApplyResources(this.numEavesLevel, "numEavesLevel");
            this.numEavesLevel.MaxValue = 1000D;
            this.numEavesLevel.MinValue = -1000D;
            this.numEavesLevel.Name = "numEavesLevel";
            this.numEavesLevel.Value = 1D;
            this.numEavesLevel.ValueType = Torvolio.CyGUI.Controls.NumericValueType.PositiveNumber;
            this.numEavesLevel.Leave += new System.EventHandler(this.this_DialogPageChanged);
            // 
            // lblHog
            // 
            resources.ApplyResources(this.lblHog, "lblHog");
            this.lblHog.Name = "lblHog";
            // 
            // lblEavesOverhang
            // 
            resources.ApplyResources(this.lblEavesOverhang, "lblEavesOverhang");
            this.lblEavesOverhang.Name = "lblEavesOverhang";
            // 
            // lblEavesLevel
            // 
            resources.ApplyResources(this.lblEavesLevel, "lblEavesLevel");
            this.lblEavesLevel.Name = "lblEavesLevel";
            // 
            // sketchStatic
            // 
            this.sketchStatic.BackColor = System.Drawing.Color.White;
            this.sketchStatic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.sketchStatic, "sketchStatic");
            this.sketchStatic.Name = "sketchStatic";
            this.sketchStatic.TabStop = false;
            // 
            // DormerArcPage
            // 
            this.Controls.Add(this.sketchStatic);
            this.Controls.Add(this.grpCommon);
            this.Name = "DormerArcPage";
            resources.ApplyResources(this, "$this");
            this.Load += new System.EventHandler(this.DormerArcPage_Load);
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).EndInit();
            this.grpCommon.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numHog)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numEavesOverhang)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numEavesLevel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.sketchStatic)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        private void this_DialogPageChanged(object sender, System.EventArgs e)
        {
            if (updatingDialogData == true) return;
            this.OnDialogPageChanged(sender, e);
        }

        private void DormerArcPage_Load(object sender, System.EventArgs e)
        {
            this.sketchStatic.AddControl(numEavesLevel, new Vector2(18, 170), "Th");
            this.sketchStatic.AddControl(numEavesOverhang, new Vector2(199, 176), "Ü");
            this.sketchStatic.AddControl(numHog, new Vector2(222, 73), "S");
        }
    }
}
