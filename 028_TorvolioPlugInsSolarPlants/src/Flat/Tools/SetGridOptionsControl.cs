/*
 * Options panel that shows the settings of a ToolSetGrid parent (auto-detect, angle, default
 * direction, remove-existing) and writes user edits back. UpdateGUI copies tool values into the
 * controls while suppressEvents is raised. Each change handler then calls UpdateTool, which copies
 * every control value into the tool and refreshes which controls are enabled. Without such a
 * parent, the controls keep their designer values and nothing is written.
 */
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using System;
using System.Windows.Forms;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    public class SetGridOptionsControl : ToolOptionsControl
    {
        /// <summary>
        /// Raised only while UpdateGUI fills the controls. Without it, setting chkAutoDetect would
        /// fire UpdateTool while numAngle still held its old value, and the tool's Angle would be
        /// overwritten with that stale value.
        /// </summary>
        private bool suppressEvents;
        private Label lblAngle;
        private CheckBox chkAutoDetect;
        private RadioButton optDirX;
        private RadioButton optDirY;
        private Label lblDefaultDir;
        private CheckBox chkRemoveExistingSystems;
        private NumericEditor numAngle;

        public SetGridOptionsControl()
            : this(null)
        {
        }

        public SetGridOptionsControl(Tool parentTool) : base(parentTool)
        {
            // The controls must exist before UpdateGUI reads or writes them.
            InitializeComponent();
            UpdateGUI();
        }

        /// <summary>
        /// Null when the parent is missing or is not a ToolSetGrid, and every tool access checks
        /// for that.
        /// </summary>
        private ToolSetGrid ParentGridTool
        {
            get { return ParentTool as ToolSetGrid; }
        }

        #region GUI Update

        private void UpdateGUI()
        {
            suppressEvents = true;

            var t = ParentGridTool;
            if (t != null)
            {
                chkAutoDetect.Checked = t.AutoDetect;
                numAngle.Value = t.Angle;
                // Both buttons are set from the single DefaultDirY flag, so exactly one ends up
                // checked.
                optDirX.Checked = !t.DefaultDirY;
                optDirY.Checked = t.DefaultDirY;
                chkRemoveExistingSystems.Checked = t.RemoveExistingSystems;
            }

            UpdateEnabled();
            suppressEvents = false;
        }

        private void UpdateTool()
        {
            var t = ParentGridTool;
            if (t != null)
            {
                t.AutoDetect = chkAutoDetect.Checked;
                t.Angle = numAngle.Value;
                // optDirX is never read: the X direction is simply the state where optDirY is
                // unchecked.
                t.DefaultDirY = optDirY.Checked;
                t.RemoveExistingSystems = chkRemoveExistingSystems.Checked;
            }

            UpdateEnabled();
        }

        private void UpdateEnabled()
        {
            lblAngle.Enabled = !chkAutoDetect.Checked;
            numAngle.Enabled = !chkAutoDetect.Checked;
        }

        #endregion

        #region Events

        private void mChkAutoDetect_CheckedChanged(object sender, EventArgs e)
        {
            if (suppressEvents)
                return;
            UpdateTool();
        }

        /// <summary>
        /// The tool is updated on both the changing and the changed notification of numAngle, so it
        /// follows the value during editing as well as when the edit is committed.
        /// </summary>
        private void mNumAngle_ValueChanging(object sender, EventArgs e)
        {
            if (suppressEvents)
                return;
            UpdateTool();
        }

        private void mNumAngle_ValueChanged(object sender, EventArgs e)
        {
            if (suppressEvents)
                return;
            UpdateTool();
        }

        /// <summary>
        /// Both radio buttons share this handler, so one switch can run UpdateTool twice. Each run
        /// rereads optDirY.
        /// </summary>
        private void mOptDirXY_CheckedChanged(object sender, EventArgs e)
        {
            if (suppressEvents)
                return;
            UpdateTool();
        }

        #endregion

        #region Designer
        /// <summary>
        /// numAngle edits radians limited to ±2π. chkRemoveExistingSystems is wired to the
        /// auto-detect handler, which only calls UpdateTool.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(SetGridOptionsControl));
            this.lblAngle = new System.Windows.Forms.Label();
            this.numAngle = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkAutoDetect = new System.Windows.Forms.CheckBox();
            this.optDirX = new System.Windows.Forms.RadioButton();
            this.optDirY = new System.Windows.Forms.RadioButton();
            this.lblDefaultDir = new System.Windows.Forms.Label();
            this.chkRemoveExistingSystems = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.numAngle)).BeginInit();
            this.SuspendLayout();
            // 
            // lblAngle
            // 
            resources.ApplyResources(this.lblAngle, "lblAngle");
            this.lblAngle.Name = "lblAngle";
            // 
            // numAngle
            // 
            this.numAngle.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numAngle, "numAngle");
            this.numAngle.MaxValue = 6.2831853071795862D;
            this.numAngle.MinValue = -6.2831853071795862D;
            this.numAngle.Name = "numAngle";
            this.numAngle.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Radian;
            this.numAngle.ValueChanging += new System.EventHandler(this.mNumAngle_ValueChanging);
            this.numAngle.ValueChanged += new System.EventHandler(this.mNumAngle_ValueChanged);
            // 
            // chkAutoDetect
            // 
            resources.ApplyResources(this.chkAutoDetect, "chkAutoDetect");
            this.chkAutoDetect.Name = "chkAutoDetect";
            this.chkAutoDetect.UseVisualStyleBackColor = true;
            this.chkAutoDetect.CheckedChanged += new System.EventHandler(this.mChkAutoDetect_CheckedChanged);
            // 
            // optDirX
            // 
            resources.ApplyResources(this.optDirX, "optDirX");
            this.optDirX.Name = "optDirX";
            this.optDirX.TabStop = true;
            this.optDirX.UseVisualStyleBackColor = true;
            this.optDirX.CheckedChanged += new System.EventHandler(this.mOptDirXY_CheckedChanged);
            // 
            // optDirY
            // 
            resources.ApplyResources(this.optDirY, "optDirY");
            this.optDirY.Name = "optDirY";
            this.optDirY.TabStop = true;
            this.optDirY.UseVisualStyleBackColor = true;
            this.optDirY.CheckedChanged += new System.EventHandler(this.mOptDirXY_CheckedChanged);
            // 
            // lblDefaultDir
            // 
            resources.ApplyResources(this.lblDefaultDir, "lblDefaultDir");
            this.lblDefaultDir.Name = "lblDefaultDir";
            // 
            // chkRemoveExistingSystems
            // 
            resources.ApplyResources(this.chkRemoveExistingSystems, "chkRemoveExistingSystems");
            this.chkRemoveExistingSystems.Name = "chkRemoveExistingSystems";
            this.chkRemoveExistingSystems.UseVisualStyleBackColor = true;
            this.chkRemoveExistingSystems.CheckedChanged += new System.EventHandler(this.mChkAutoDetect_CheckedChanged);
            // 
            // SetGridOptionsControl
            // 
            this.Controls.Add(this.chkRemoveExistingSystems);
            this.Controls.Add(this.lblDefaultDir);
            this.Controls.Add(this.optDirY);
            this.Controls.Add(this.optDirX);
            this.Controls.Add(this.chkAutoDetect);
            this.Controls.Add(this.lblAngle);
            this.Controls.Add(this.numAngle);
            this.Name = "SetGridOptionsControl";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.numAngle)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
