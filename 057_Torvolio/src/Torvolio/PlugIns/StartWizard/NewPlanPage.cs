/*
 * Collects the wall lengths, wall depth, wall height, inner or outer measuring and a save-settings
 * flag for a new plan, and copies them between the page's controls and a NewPlanData object.
 * UpdateDialogData works in both directions: with true it writes control values into the data and
 * validates them, and with false it loads the controls from the data. OnPageActivated first copies
 * the room type from the wizard's NewProjectData and refreshes the editors' units, then loads the
 * controls. The room type decides which length inputs are visible and which embedded plan image is
 * shown. A non-empty first error label stops the wizard from finishing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using ProjectWizard;


namespace Torvolio.PlugIns.StartWizard
{
    /// <summary>
    /// Page for the dimension inputs.
    /// </summary>
    public sealed class NewPlanPage : CyWizardPage
    {
        #region Member variables
        // Plan images (loaded from embedded resources)
        private System.Drawing.Image pagePlanOuter = null;
        /// <summary>
        /// Both images are reloaded on every UpdateDialogData call, and pbPlan shows one of them
        /// depending on the inner/outer option.
        /// </summary>
        private System.Drawing.Image pagePlanInner = null;

        private System.ComponentModel.IContainer components = null;
        private NumericEditor numL5;
        private NumericEditor numL4;
        private NumericEditor numL3;
        private NumericEditor numL2;
        private NumericEditor numL1;
        private Label lbl1;
        private Label lbl3;
        private Label lbl2;
        private Label lbl4;
        private Label lbl5;
        private Label lblWallDepth;
        private NumericEditor numWallDepth;
        private Label lblWallHeight;
        private RadioButton optOuterDimensions;
        private RadioButton optInnerDimensions;
        private PictureBox pbPlan;
        private GroupBox grpDimensions;
        private Label lblErrorInput;
        private Label lblErrorInput2;
        private GroupBox groupBox2;
        private CheckBox chkSaveSettings;
        private NumericEditor numWallHeight;

        /// <summary>
        /// Panel holding the wall depth and wall height inputs
        /// </summary>
        private System.Windows.Forms.Panel pnlStoryDetails;
        #endregion

        #region Constructors and Destructors

        public NewPlanPage()
        {
            // This call is required by the Windows Forms designer.
            InitializeComponent();

            // Changes to the options, editors and checkbox are all routed to OnWizardPageChanged;
            // the L1–L5 editors are hooked on both ValueChanging and ValueChanged.
            this.optOuterDimensions.CheckedChanged += OnWizardPageChanged;
            this.optInnerDimensions.CheckedChanged += OnWizardPageChanged;
            numWallDepth.ValueChanged += OnWizardPageChanged;
            numWallHeight.ValueChanging += OnWizardPageChanged;
            numWallDepth.ValueChanged += OnWizardPageChanged;
            numWallHeight.ValueChanging += OnWizardPageChanged;
            this.numL1.ValueChanged += OnWizardPageChanged;
            this.numL1.ValueChanging += OnWizardPageChanged;
            this.numL2.ValueChanged += OnWizardPageChanged;
            this.numL2.ValueChanging += OnWizardPageChanged;
            this.numL3.ValueChanged += OnWizardPageChanged;
            this.numL3.ValueChanging += OnWizardPageChanged;
            this.numL4.ValueChanged += OnWizardPageChanged;
            this.numL4.ValueChanging += OnWizardPageChanged;
            this.numL5.ValueChanged += OnWizardPageChanged;
            this.numL5.ValueChanging += OnWizardPageChanged;
            this.chkSaveSettings.CheckedChanged += OnWizardPageChanged;
            this.Dock = DockStyle.Fill;
        }

        #endregion

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // The flag blocks nested calls while values are being copied, and such a call returns
            // Nothing.
            if (updatingDialogData)
                return UpdateDialogDataResult.Nothing;

            // If Data is not a NewPlanData, InternalError is returned without touching any
            // control.
            NewPlanData npd = Data as NewPlanData;
            if (npd == null)
                return UpdateDialogDataResult.InternalError;

            updatingDialogData = true;
            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                // Update data from dialog's controls
                npd.WallDepth = numWallDepth.Value;
                npd.Height = numWallHeight.Value;
                npd.InnerDimensions = optInnerDimensions.Checked;
                List<double> wallDimensions;
                // The list stored for the current room type is refilled in place in editor order
                // L1..L5, so it holds five values even when some editors are hidden.
                npd.WallDimensions.TryGetValue(npd.RoomType, out wallDimensions);
                wallDimensions.Clear();
                wallDimensions.Add(numL1.Value);
                wallDimensions.Add(numL2.Value);
                wallDimensions.Add(numL3.Value);
                wallDimensions.Add(numL4.Value);
                wallDimensions.Add(numL5.Value);

                // Effect of change of dialog data - Verify inputs
                VerifyInput();

                result = UpdateDialogDataResult.DataOk;
            }
            else
            {
                // Update dialog's controls from data
                List<double> wallDimensions;
                npd.WallDimensions.TryGetValue(npd.RoomType, out wallDimensions);
                // Indexes 0 to 4 are read, so the stored list must hold at least five entries or
                // this throws ArgumentOutOfRangeException.
                numL1.Value = wallDimensions[0];
                numL2.Value = wallDimensions[1];
                numL3.Value = wallDimensions[2];
                numL4.Value = wallDimensions[3];
                numL5.Value = wallDimensions[4];
                numWallDepth.Value = npd.WallDepth;
                numWallHeight.Value = npd.Height;
                // Both radio buttons are set explicitly, so the inner/outer state always matches
                // the data.
                optInnerDimensions.Checked = npd.InnerDimensions;
                optOuterDimensions.Checked = !npd.InnerDimensions;
                chkSaveSettings.Checked = npd.SaveSettings;

                result = UpdateDialogDataResult.DataChanged;
            }
            updatingDialogData = false;

            // Images are loaded from the embedded resources, here we always load the correct image
            pagePlanInner = ResourceHelper.LoadBitmap("img" + Enum.GetName(typeof(RoomType), npd.RoomType) + "Inner");
            pagePlanOuter = ResourceHelper.LoadBitmap("img" + Enum.GetName(typeof(RoomType), npd.RoomType) + "Outer");
            // depending on roomtype show inputs or not
            numL3.Visible = npd.RoomType != RoomType.Rectangle;
            lbl3.Visible = numL3.Visible;
            numL4.Visible = npd.RoomType != RoomType.Rectangle;
            lbl4.Visible = numL4.Visible;
            numL5.Visible = npd.RoomType == RoomType.UShaped || npd.RoomType == RoomType.Porched;
            lbl5.Visible = numL5.Visible;

            this.pbPlan.Image = optInnerDimensions.Checked ? this.pagePlanInner : this.pagePlanOuter;
            // This runs after both branches; when loading, the checkbox was just set from the
            // data, so the value stays the same.
            npd.SaveSettings = chkSaveSettings.Checked;

            return result;
        }

        #region OnInitDialogPage

        /// <summary>
        /// Initialize the page's contents.
        /// </summary>
        /// <param name="sender">Sender of this event</param>
        /// <param name="e">Event arguments</param>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // Set dialog caption
            this.Text = string.Format(ResourceHelper.GetString("strTitlePages"), ParentWizard.WizardPages.IndexOf(this) + 1,
                ParentWizard.WizardPages.Count) + this.Text;
        }

        #endregion

        public override void OnPageActivated(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
        {
            // get the RoomType from the project data to update the UI
            NewPlanData npd = Data as NewPlanData;
            NewProjectData projectData = null;
            // The match is on the exact type NewProjectData, so a subclass is not found, and the
            // first match wins.
            foreach (CyDialogData dd in Data.DialogDataObjects)
            {
                if (dd.GetType() == typeof(NewProjectData))
                {
                    projectData = (NewProjectData)(object)dd;
                    break;
                }
            }

            // If either object is missing, RoomType keeps its previous value.
            if (npd != null && projectData != null)
                npd.RoomType = projectData.RoomType;

            // Unit display is refreshed before the values are loaded, so the values are shown in
            // the current units.
            numL1.OnUnitSettingsChanged();
            numL2.OnUnitSettingsChanged();
            numL3.OnUnitSettingsChanged();
            numL4.OnUnitSettingsChanged();
            numL5.OnUnitSettingsChanged();

            numWallDepth.OnUnitSettingsChanged();
            numWallHeight.OnUnitSettingsChanged();

            // Loads the controls from the data, which also sets the visible inputs and the plan
            // image for the room type.
            UpdateDialogData(false);
        }

        protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            // Checking only the first label is enough, because the second is filled only when
            // there are at least two invalid walls.
            if (lblErrorInput.Text != string.Empty)
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Validate the inputs
        /// </summary>
        private void VerifyInput()
        {
            NewPlanData npd = Data as NewPlanData;
            // Rectangle plans skip validation and leave both error labels unchanged.
            if (npd == null || npd.RoomType == RoomType.Rectangle)
                return;

            List<int> wrongWalls = npd.GetInvalidDimensionIndexes();
            // Only the first two invalid indexes are reported; they are zero-based, so index 2 is
            // shown as wall 3.
            string errorMessage = wrongWalls.Count > 0 ? string.Format(ResourceHelper.GetString("strWrongDimension"), wrongWalls[0] + 1) : string.Empty;
            lblErrorInput.Text = errorMessage;
            errorMessage = wrongWalls.Count > 1 ? string.Format(ResourceHelper.GetString("strWrongDimension"), wrongWalls[1] + 1) : string.Empty;
            lblErrorInput2.Text = errorMessage;
        }

        /// <summary>
        /// Releases the designer's component container before the base disposal.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the controls. L1 to L5 accept 0.01 to 500000 and carry Tags "0" to "4", which
        /// match their positions in the wall list. Wall height accepts 0.001 to 1000, and wall
        /// depth has a minimum of 0.001. Text and layout come from the form's resources.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NewPlanPage));
            this.numL5 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numL4 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numL3 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numL2 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numL1 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lbl1 = new System.Windows.Forms.Label();
            this.lbl3 = new System.Windows.Forms.Label();
            this.lbl2 = new System.Windows.Forms.Label();
            this.lbl4 = new System.Windows.Forms.Label();
            this.lbl5 = new System.Windows.Forms.Label();
            this.lblWallDepth = new System.Windows.Forms.Label();
            this.numWallDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblWallHeight = new System.Windows.Forms.Label();
            this.optOuterDimensions = new System.Windows.Forms.RadioButton();
            this.optInnerDimensions = new System.Windows.Forms.RadioButton();
            this.pbPlan = new System.Windows.Forms.PictureBox();
            this.grpDimensions = new System.Windows.Forms.GroupBox();
            this.pnlStoryDetails = new System.Windows.Forms.Panel();
            this.numWallHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblErrorInput2 = new System.Windows.Forms.Label();
            this.lblErrorInput = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.chkSaveSettings = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.numL5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numL4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numL3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numL2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numL1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWallDepth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPlan)).BeginInit();
            this.grpDimensions.SuspendLayout();
            this.pnlStoryDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numWallHeight)).BeginInit();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // numL5
            // 
            this.numL5.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numL5, "numL5");
            this.numL5.MaxValue = 500000D;
            this.numL5.MinValue = 0.01D;
            this.numL5.Name = "numL5";
            this.numL5.Tag = "4";
            this.numL5.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numL4
            // 
            this.numL4.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numL4, "numL4");
            this.numL4.MaxValue = 500000D;
            this.numL4.MinValue = 0.01D;
            this.numL4.Name = "numL4";
            this.numL4.Tag = "3";
            this.numL4.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numL3
            // 
            this.numL3.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numL3, "numL3");
            this.numL3.MaxValue = 500000D;
            this.numL3.MinValue = 0.01D;
            this.numL3.Name = "numL3";
            this.numL3.Tag = "2";
            this.numL3.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numL2
            // 
            this.numL2.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numL2, "numL2");
            this.numL2.MaxValue = 500000D;
            this.numL2.MinValue = 0.01D;
            this.numL2.Name = "numL2";
            this.numL2.Tag = "1";
            this.numL2.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numL1
            // 
            this.numL1.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numL1, "numL1");
            this.numL1.MaxValue = 500000D;
            this.numL1.MinValue = 0.01D;
            this.numL1.Name = "numL1";
            this.numL1.Tag = "0";
            this.numL1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lbl1
            // 
            resources.ApplyResources(this.lbl1, "lbl1");
            this.lbl1.BackColor = System.Drawing.Color.Transparent;
            this.lbl1.Name = "lbl1";
            // 
            // lbl3
            // 
            resources.ApplyResources(this.lbl3, "lbl3");
            this.lbl3.BackColor = System.Drawing.Color.Transparent;
            this.lbl3.Name = "lbl3";
            // 
            // lbl2
            // 
            resources.ApplyResources(this.lbl2, "lbl2");
            this.lbl2.BackColor = System.Drawing.Color.Transparent;
            this.lbl2.Name = "lbl2";
            // 
            // lbl4
            // 
            resources.ApplyResources(this.lbl4, "lbl4");
            this.lbl4.BackColor = System.Drawing.Color.Transparent;
            this.lbl4.Name = "lbl4";
            // 
            // lbl5
            // 
            resources.ApplyResources(this.lbl5, "lbl5");
            this.lbl5.BackColor = System.Drawing.Color.Transparent;
            this.lbl5.Name = "lbl5";
            // 
            // lblWallDepth
            // 
            resources.ApplyResources(this.lblWallDepth, "lblWallDepth");
            this.lblWallDepth.BackColor = System.Drawing.Color.Transparent;
            this.lblWallDepth.Name = "lblWallDepth";
            // 
            // numWallDepth
            // 
            this.numWallDepth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numWallDepth, "numWallDepth");
            this.numWallDepth.MinValue = 0.001D;
            this.numWallDepth.Name = "numWallDepth";
            this.numWallDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblWallHeight
            // 
            resources.ApplyResources(this.lblWallHeight, "lblWallHeight");
            this.lblWallHeight.BackColor = System.Drawing.Color.Transparent;
            this.lblWallHeight.Name = "lblWallHeight";
            // 
            // optOuterDimensions
            // 
            this.optOuterDimensions.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.optOuterDimensions, "optOuterDimensions");
            this.optOuterDimensions.Name = "optOuterDimensions";
            this.optOuterDimensions.TabStop = true;
            this.optOuterDimensions.UseVisualStyleBackColor = false;
            // 
            // optInnerDimensions
            // 
            this.optInnerDimensions.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.optInnerDimensions, "optInnerDimensions");
            this.optInnerDimensions.Name = "optInnerDimensions";
            this.optInnerDimensions.TabStop = true;
            this.optInnerDimensions.UseVisualStyleBackColor = false;
            // 
            // pbPlan
            // 
            resources.ApplyResources(this.pbPlan, "pbPlan");
            this.pbPlan.Name = "pbPlan";
            this.pbPlan.TabStop = false;
            // 
            // grpDimensions
            // 
            this.grpDimensions.BackColor = System.Drawing.Color.Transparent;
            this.grpDimensions.Controls.Add(this.pnlStoryDetails);
            this.grpDimensions.Controls.Add(this.lblErrorInput2);
            this.grpDimensions.Controls.Add(this.lblErrorInput);
            this.grpDimensions.Controls.Add(this.lbl1);
            this.grpDimensions.Controls.Add(this.numL5);
            this.grpDimensions.Controls.Add(this.optOuterDimensions);
            this.grpDimensions.Controls.Add(this.optInnerDimensions);
            this.grpDimensions.Controls.Add(this.numL4);
            this.grpDimensions.Controls.Add(this.lbl3);
            this.grpDimensions.Controls.Add(this.numL1);
            this.grpDimensions.Controls.Add(this.numL3);
            this.grpDimensions.Controls.Add(this.lbl4);
            this.grpDimensions.Controls.Add(this.lbl2);
            this.grpDimensions.Controls.Add(this.numL2);
            this.grpDimensions.Controls.Add(this.lbl5);
            resources.ApplyResources(this.grpDimensions, "grpDimensions");
            this.grpDimensions.Name = "grpDimensions";
            this.grpDimensions.TabStop = false;
            // 
            // pnlStoryDetails
            // 
            this.pnlStoryDetails.Controls.Add(this.lblWallDepth);
            this.pnlStoryDetails.Controls.Add(this.numWallHeight);
            this.pnlStoryDetails.Controls.Add(this.numWallDepth);
            this.pnlStoryDetails.Controls.Add(this.lblWallHeight);
            resources.ApplyResources(this.pnlStoryDetails, "pnlStoryDetails");
            this.pnlStoryDetails.Name = "pnlStoryDetails";
            // 
            // numWallHeight
            // 
            this.numWallHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numWallHeight, "numWallHeight");
            this.numWallHeight.MaxValue = 1000D;
            this.numWallHeight.MinValue = 0.001D;
            this.numWallHeight.Name = "numWallHeight";
            this.numWallHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblErrorInput2
            // 
            resources.ApplyResources(this.lblErrorInput2, "lblErrorInput2");
            this.lblErrorInput2.ForeColor = System.Drawing.Color.Red;
            this.lblErrorInput2.Name = "lblErrorInput2";
            // 
            // lblErrorInput
            // 
            resources.ApplyResources(this.lblErrorInput, "lblErrorInput");
            this.lblErrorInput.ForeColor = System.Drawing.Color.Red;
            this.lblErrorInput.Name = "lblErrorInput";
            // 
            // groupBox2
            // 
            this.groupBox2.BackColor = System.Drawing.Color.Transparent;
            this.groupBox2.Controls.Add(this.chkSaveSettings);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // chkSaveSettings
            // 
            this.chkSaveSettings.BackColor = System.Drawing.Color.Transparent;
            this.chkSaveSettings.Checked = true;
            this.chkSaveSettings.CheckState = System.Windows.Forms.CheckState.Checked;
            resources.ApplyResources(this.chkSaveSettings, "chkSaveSettings");
            this.chkSaveSettings.Name = "chkSaveSettings";
            this.chkSaveSettings.UseVisualStyleBackColor = false;
            // 
            // NewPlanPage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.grpDimensions);
            this.Controls.Add(this.pbPlan);
            this.Name = "NewPlanPage";
            ((System.ComponentModel.ISupportInitialize)(this.numL5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numL4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numL3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numL2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numL1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWallDepth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbPlan)).EndInit();
            this.grpDimensions.ResumeLayout(false);
            this.grpDimensions.PerformLayout();
            this.pnlStoryDetails.ResumeLayout(false);
            this.pnlStoryDetails.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numWallHeight)).EndInit();
            this.groupBox2.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
