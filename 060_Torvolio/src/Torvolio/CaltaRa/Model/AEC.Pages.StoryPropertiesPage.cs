/*
 * Edits a story's name, level, height, automatic-ceiling flag and its floor, ceiling and paneling
 * presets, and shows the derived clear and story heights read-only. OnInitDialogPage uses the
 * second dialog data object to decide whether the story already exists or is being created above
 * or below another. For a new story below, it also records that story's top. UpdateDialogData then
 * moves values between StoryProperties and the editors in either direction, and for a new story
 * below it recomputes the level so that the recorded top stays fixed.
 */
namespace Torvolio.CaltaRa.Model
{
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
    using Infragistics.Win.Misc;
    using Infragistics.Win.UltraWinEditors;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Resources;
    using System.Windows.Forms;

    public class StoryPropertiesPage : CyUserDialogPage
    {
        private UltraGroupBox uGBox_Few;
        private UltraTextEditor uTextE_FewName;
        private Label lbl_FewName;
        private UltraGroupBox uGBox_High_Height_Thickness;
        private NumericEditor mEdit_FewHeight;
        private NumericEditor mEdit_FewHeightLevel;
        private Label lbl_FewLevel;
        private Label lbl_FewHeight;
        private Label lbl_FewSkale;
        private NumericEditor mEdit_FewSkale;
        private Label lbl_FewFormHeight;
        private NumericEditor mEdit_FewFormHeight;
        private Label lbl_FewDeckenGEDK;
        private NumericEditor mEdit_FewDeckenGEDK;
        private CheckBox chk_FewAutomaticHeight;
        private PictureBox ucSketch;
        private Label lblSketchHeight;
        private Label lblSketchClearHeight;
        private Label lblSketchStoryHeight;
        private Label lblStoryHeight;
        private Label lblClearHeight;
        private NumericEditor mEditStoryHeight;
        private NumericEditor mEditClearHeight;
        /// <summary>
        /// Top of a new story below, taken as Level + Height at initialisation; it is set only for
        /// NewStoryBelow and is used on every read to derive Level from Height.
        /// </summary>
        private double m_DoubleDecke;
        /// <summary>
        /// Stays ExistingStory, the enum's first value, unless a StoryTransferProperties is found
        /// in OnInitDialogPage.
        /// </summary>
        private StoryType m_StoryType;
        private System.ComponentModel.IContainer components;

        public StoryPropertiesPage()
            : this(false)
        {
        }

        /// <summary>
        /// With preInitialize, only the page size and caption are loaded from resources and no
        /// controls are built, so the control fields stay null.
        /// </summary>
        public StoryPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
                base.preInitialized = true;
                //Resources
                ResourceManager resources = new ResourceManager(typeof(StoryPropertiesPage));
                base.preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
                base.preInitText = resources.GetString("$this.Text");
            }
            else
                this.InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            StoryTransferProperties properties = null;
            // The transfer settings are looked for at index 1, hence Count > 1; without them the
            // story type keeps its default.
            if ((base.Data.DialogDataObjects != null) && (base.Data.DialogDataObjects.Count > 1))
                properties = base.Data.DialogDataObjects[1] as StoryTransferProperties;
            if (properties != null)
                m_StoryType = properties.Above ? StoryType.NewStoryAbove : StoryType.NewStoryBelow;
            // eine Decke darunter fuer neue Geschosse
            StoryProperties properties2 = base.Data as StoryProperties;
            // Example: Level 3.0 and Height 2.75 give a top of 5.75 for the new story below.
            if ((properties2 != null) && (m_StoryType == StoryType.NewStoryBelow))
                m_DoubleDecke = properties2.Level + properties2.Height;
            // Only an existing story can have its level typed in; for a new story below the level
            // is derived from the height.
            mEdit_FewHeightLevel.Editable = (m_StoryType == StoryType.ExistingStory);
            base.OnInitDialogPage(sender, e);
        }
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call made while an update is in progress returns Unknown and touches neither the
            // data nor the editors.
            if (updatingDialogData)
                return UpdateDialogDataResult.Unknown;
            
            StoryProperties data = base.Data as StoryProperties;
            if (data == null)
                return UpdateDialogDataResult.Error;
            Torvolio.CaltaRa.Elements.BaseCeiling aufboden = null;
            BStory parent = data.Parent as BStory;
            if (parent != null)
            {
                // If the parent is a BStory with a ceiling, that ceiling's thickness is shown
                // instead of the ceiling preset.
                aufboden = parent.GetCeiling();
            }
            updatingDialogData = true;
            UpdateDialogDataResult result;
            if (!updateDialogData)
            {
                uTextE_FewName.Text = data.ObjectName;
                mEdit_FewHeightLevel.Value = data.Level;
                mEdit_FewHeight.Value = data.Height;
                mEditClearHeight.Value = data.ClearHeight;
                mEditStoryHeight.Value = data.StoryHeight;
                chk_FewAutomaticHeight.Checked = data.AutomaticCeiling;
                mEdit_FewSkale.Value = data.FloorHeightPreset;
                if (aufboden != null)
                {
                    mEdit_FewDeckenGEDK.Value = aufboden.Thickness;
                }
                else
                {
                    mEdit_FewDeckenGEDK.Value = data.CeilingHeightPreset;
                }
                mEdit_FewFormHeight.Value = data.PanelingThicknessPreset;
                result = UpdateDialogDataResult.Write;
            }
            else
            {
                data.ObjectName = uTextE_FewName.Text;
                data.Level = mEdit_FewHeightLevel.Value;
                data.Height = mEdit_FewHeight.Value;
               data.AutomaticCeiling= chk_FewAutomaticHeight.Checked;
                data.FloorHeightPreset = mEdit_FewSkale.Value;
                // Whatever the editor holds is stored as the preset, including a thickness that
                // was shown from the parent's ceiling.
                data.CeilingHeightPreset=    mEdit_FewDeckenGEDK.Value;
                data.PanelingThicknessPreset = mEdit_FewFormHeight.Value;
                // The read-only clear and story heights are refreshed from the data once the
                // inputs are stored.
                mEditClearHeight.Value = data.ClearHeight;
                mEditStoryHeight.Value = data.StoryHeight;
                if (m_StoryType == StoryType.NewStoryBelow)
                {
                    // Keeps the top fixed: with a top of 5.75, a new Height of 3.0 gives Level
                    // 2.75, which is shown back in the level editor.
                    data.Level = m_DoubleDecke - data.Height;
                    mEdit_FewHeightLevel.Value = data.Level;
                }
                result = UpdateDialogDataResult.Read;
            }
            updatingDialogData = false;
            return result;
        }
        /// <summary>
        /// Editor ranges set here are level -1000..1000, heights 0.01..1000, floor and ceiling
        /// presets 0.001..10 and paneling up to 1.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources
                = new System.ComponentModel.ComponentResourceManager(typeof(StoryPropertiesPage));
            this.uGBox_Few = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblStoryHeight = new System.Windows.Forms.Label();
            this.lblClearHeight = new System.Windows.Forms.Label();
            this.mEditStoryHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.mEditClearHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chk_FewAutomaticHeight = new System.Windows.Forms.CheckBox();
            this.lbl_FewLevel = new System.Windows.Forms.Label();
            this.mEdit_FewHeightLevel = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lbl_FewHeight = new System.Windows.Forms.Label();
            this.mEdit_FewHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.uTextE_FewName = new UltraTextEditor();
            this.lbl_FewName = new System.Windows.Forms.Label();
            this.uGBox_High_Height_Thickness = new Infragistics.Win.Misc.UltraGroupBox();
            this.lbl_FewFormHeight = new System.Windows.Forms.Label();
            this.mEdit_FewFormHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.mEdit_FewSkale = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lbl_FewDeckenGEDK = new System.Windows.Forms.Label();
            this.mEdit_FewDeckenGEDK = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lbl_FewSkale = new System.Windows.Forms.Label();
            this.ucSketch = new System.Windows.Forms.PictureBox();
            this.lblSketchHeight = new System.Windows.Forms.Label();
            this.lblSketchClearHeight = new System.Windows.Forms.Label();
            this.lblSketchStoryHeight = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.uGBox_Few)).BeginInit();
            this.uGBox_Few.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mEditStoryHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.mEditClearHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.mEdit_FewHeightLevel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.mEdit_FewHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.uTextE_FewName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.uGBox_High_Height_Thickness)).BeginInit();
            this.uGBox_High_Height_Thickness.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mEdit_FewFormHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.mEdit_FewSkale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.mEdit_FewDeckenGEDK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ucSketch)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // uGBox_Few
            // 
            this.uGBox_Few.Controls.Add(this.lblStoryHeight);
            this.uGBox_Few.Controls.Add(this.lblClearHeight);
            this.uGBox_Few.Controls.Add(this.mEditStoryHeight);
            this.uGBox_Few.Controls.Add(this.mEditClearHeight);
            this.uGBox_Few.Controls.Add(this.chk_FewAutomaticHeight);
            this.uGBox_Few.Controls.Add(this.lbl_FewLevel);
            this.uGBox_Few.Controls.Add(this.mEdit_FewHeightLevel);
            this.uGBox_Few.Controls.Add(this.lbl_FewHeight);
            this.uGBox_Few.Controls.Add(this.mEdit_FewHeight);
            this.uGBox_Few.Controls.Add(this.uTextE_FewName);
            this.uGBox_Few.Controls.Add(this.lbl_FewName);
            resources.ApplyResources(this.uGBox_Few, "grpCommon");
            this.uGBox_Few.Name = "grpCommon";
            // 
            // lblStoryHeight
            // 
            resources.ApplyResources(this.lblStoryHeight, "lblStoryHeight");
            this.lblStoryHeight.Name = "lblStoryHeight";
            // 
            // lblClearHeight
            // 
            resources.ApplyResources(this.lblClearHeight, "lblClearHeight");
            this.lblClearHeight.Name = "lblClearHeight";
            // 
            // mEditStoryHeight
            // 
            this.mEditStoryHeight.BackColor = System.Drawing.Color.Transparent;
            this.mEditStoryHeight.Editable = false;
            resources.ApplyResources(this.mEditStoryHeight, "numStoryHeight");
            this.mEditStoryHeight.MaxValue = 1000D;
            this.mEditStoryHeight.MinValue = 0.01;
            this.mEditStoryHeight.Name = "numStoryHeight";
            this.mEditStoryHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal;
            // 
            // mEditClearHeight
            // 
            this.mEditClearHeight.BackColor = System.Drawing.Color.Transparent;
            this.mEditClearHeight.Editable = false;
            resources.ApplyResources(this.mEditClearHeight, "numClearHeight");
            this.mEditClearHeight.MaxValue = 1000D;
            this.mEditClearHeight.MinValue = 0.01;
            this.mEditClearHeight.Name = "numClearHeight";
            this.mEditClearHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal;
            // 
            // chk_FewAutomaticHeight
            // 
            resources.ApplyResources(this.chk_FewAutomaticHeight, "cbAutomaticCeiling");
            this.chk_FewAutomaticHeight.Name = "cbAutomaticCeiling";
            this.chk_FewAutomaticHeight.UseVisualStyleBackColor = true;
            // 
            // lbl_FewLevel
            // 
            resources.ApplyResources(this.lbl_FewLevel, "lblLevel");
            this.lbl_FewLevel.Name = "lblLevel";
            // 
            // mEdit_FewHeightLevel
            // 
            this.mEdit_FewHeightLevel.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.mEdit_FewHeightLevel, "numLevel");
            this.mEdit_FewHeightLevel.MaxValue = 1000D;
            this.mEdit_FewHeightLevel.MinValue = -1000D;
            this.mEdit_FewHeightLevel.Name = "numLevel";
            this.mEdit_FewHeightLevel.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal;
            // 
            // lbl_FewHeight
            // 
            resources.ApplyResources(this.lbl_FewHeight, "lblHeight");
            this.lbl_FewHeight.Name = "lblHeight";
            // 
            // mEdit_FewHeight
            // 
            this.mEdit_FewHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.mEdit_FewHeight, "numHeight");
            this.mEdit_FewHeight.MaxValue = 1000D;
            this.mEdit_FewHeight.MinValue = 0.01;
            this.mEdit_FewHeight.Name = "numHeight";
            this.mEdit_FewHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal;
            // 
            // uTextE_FewName
            // 
            resources.ApplyResources(this.uTextE_FewName, "txtName");
            this.uTextE_FewName.Name = "txtName";
            // 
            // lbl_FewName
            // 
            resources.ApplyResources(this.lbl_FewName, "lblName");
            this.lbl_FewName.Name = "lblName";
            // 
            // uGBox_High_Height_Thickness
            // 
            this.uGBox_High_Height_Thickness.Controls.Add(this.lbl_FewFormHeight);
            this.uGBox_High_Height_Thickness.Controls.Add(this.mEdit_FewFormHeight);
            this.uGBox_High_Height_Thickness.Controls.Add(this.mEdit_FewSkale);
            this.uGBox_High_Height_Thickness.Controls.Add(this.lbl_FewDeckenGEDK);
            this.uGBox_High_Height_Thickness.Controls.Add(this.mEdit_FewDeckenGEDK);
            this.uGBox_High_Height_Thickness.Controls.Add(this.lbl_FewSkale);
            resources.ApplyResources(this.uGBox_High_Height_Thickness, "grpHeights");
            this.uGBox_High_Height_Thickness.Name = "grpHeights";
            // 
            // lbl_FewFormHeight
            // 
            resources.ApplyResources(this.lbl_FewFormHeight, "lblPanelingThickness");
            this.lbl_FewFormHeight.Name = "lblPanelingThickness";
            // 
            // mEdit_FewFormHeight
            // 
            this.mEdit_FewFormHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.mEdit_FewFormHeight, "numPanelingThickness");
            this.mEdit_FewFormHeight.MaxValue = 1D;
            this.mEdit_FewFormHeight.Name = "numPanelingThickness";
            this.mEdit_FewFormHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal;

            // 
            // mEdit_FewSkale
            // 
            this.mEdit_FewSkale.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.mEdit_FewSkale, "numFloorHeight");
            this.mEdit_FewSkale.MaxValue = 10D;
            this.mEdit_FewSkale.MinValue = 0.001D;
            this.mEdit_FewSkale.Name = "numFloorHeight";
            this.mEdit_FewSkale.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal;
            // 
            // lbl_FewDeckenGEDK
            // 
            resources.ApplyResources(this.lbl_FewDeckenGEDK, "lblCeilingHeight");
            this.lbl_FewDeckenGEDK.Name = "lblCeilingHeight";
            // 
            // mEdit_FewDeckenGEDK
            // 
            this.mEdit_FewDeckenGEDK.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.mEdit_FewDeckenGEDK, "numCeilingHeight");
            this.mEdit_FewDeckenGEDK.MaxValue = 10D;
            this.mEdit_FewDeckenGEDK.MinValue = 0.001D;
            this.mEdit_FewDeckenGEDK.Name = "numCeilingHeight";
            this.mEdit_FewDeckenGEDK.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal;
            // 
            // lbl_FewSkale
            // 
            resources.ApplyResources(this.lbl_FewSkale, "lblFloorHeight");
            this.lbl_FewSkale.Name = "lblFloorHeight";
            // 
            // ucSketch
            // 
            this.ucSketch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.ucSketch, "picSketch");
            this.ucSketch.Name = "picSketch";
            this.ucSketch.TabStop = false;
            // 
            // lblSketchHeight
            // 
            resources.ApplyResources(this.lblSketchHeight, "lblSketchHeight");
            this.lblSketchHeight.BackColor = System.Drawing.Color.White;
            this.lblSketchHeight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblSketchHeight.Name = "lblSketchHeight";
            // 
            // lblSketchClearHeight
            // 
            resources.ApplyResources(this.lblSketchClearHeight, "lblSketchClearHeight");
            this.lblSketchClearHeight.BackColor = System.Drawing.Color.White;
            this.lblSketchClearHeight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblSketchClearHeight.Name = "lblSketchClearHeight";
            // 
            // lblSketchStoryHeight
            // 
            resources.ApplyResources(this.lblSketchStoryHeight, "lblSketchStoryHeight");
            this.lblSketchStoryHeight.BackColor = System.Drawing.Color.White;
            this.lblSketchStoryHeight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblSketchStoryHeight.Name = "lblSketchStoryHeight";
            // 
            // StoryPropertiesPage
            // 
            this.Controls.Add(this.lblSketchStoryHeight);
            this.Controls.Add(this.lblSketchClearHeight);
            this.Controls.Add(this.lblSketchHeight);
            this.Controls.Add(this.ucSketch);
            this.Controls.Add(this.uGBox_Few);
            this.Controls.Add(this.uGBox_High_Height_Thickness);
            this.Name = "StoryPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.uGBox_Few)).EndInit();
            this.uGBox_Few.ResumeLayout(false);
            this.uGBox_Few.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mEditStoryHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.mEditClearHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.mEdit_FewHeightLevel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.mEdit_FewHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.uTextE_FewName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.uGBox_High_Height_Thickness)).EndInit();
            this.uGBox_High_Height_Thickness.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mEdit_FewFormHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.mEdit_FewSkale)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.mEdit_FewDeckenGEDK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ucSketch)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private enum StoryType
        {
            ExistingStory,
            NewStoryAbove,
            NewStoryBelow
        }
    }
}
