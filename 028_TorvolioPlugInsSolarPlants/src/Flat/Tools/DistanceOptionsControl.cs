/*
 * Options panel for a multi-area edit tool that edits one distance value and passes it straight to
 * the parent tool. The constructor loads the tool's current Distance into the editor. Each edit is
 * written back to the tool, both while the value is still changing and once it is committed, and
 * isUpdating suppresses that write-back during the initial load. The default button stores the
 * value as the Distance option of the configuration category for the tool's area properties and
 * persists it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;


namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    /// <summary>
    /// Allows the user to set the distance from the previous area in a multiple area edit tool
    /// </summary>
    public class DistanceOptionsControl : ToolOptionsControl
    {
        /// <summary>
        /// True only while UpdateFromTool sets the editor, so the change events that this raises do
        /// not write the same value back to the tool.
        /// </summary>
        private bool isUpdating;
        private Label lblDistance;
        private NumericEditor numDistance;
        private Button btnDefault;

        /// <summary>
        /// With no tool, ParentPolyAreaTool is null, so loading and applying values do nothing.
        /// </summary>
        public DistanceOptionsControl() :
            this(null)
        {
        }

        public DistanceOptionsControl(Tool parentTool) : base(parentTool)
        {
            InitializeComponent();
            UpdateFromTool();
        }

        private void UpdateFromTool()
        {
            isUpdating = true;
            IPolyAreaToolExtended parentPolyAreaTool = ParentPolyAreaTool;
            if (parentPolyAreaTool != null)
            {
                numDistance.Value = parentPolyAreaTool.Distance;
            }
            isUpdating = false;
        }

        private void ApplyToTool()
        {
            IPolyAreaToolExtended parentPolyAreaTool = ParentPolyAreaTool;
            if (parentPolyAreaTool != null)
            {
                parentPolyAreaTool.Distance = numDistance.Value;
            }
        }

        private void numDistance_ValueChanging(object sender, EventArgs e)
        {
            if (isUpdating)
                return;
            ApplyToTool();
        }

        private void numDistance_ValueChanged(object sender, EventArgs e)
        {
            if (isUpdating)
                return;
            ApplyToTool();
        }

        private void btnDefault_Click(object sender, EventArgs e)
        {
            string categoryName = GlobalConfig.GetCategoryName(CyConfigCategoryType.Properties, ParentPolyAreaTool.AreaProps);
            CyConfigCategory category = GlobalConfig.Categories[categoryName, true];
            if (category != null)
            {
                CyConfigOption option = category.Options["Distance", true];
                if (option != null)
                {
                    option.Value = numDistance.Value;
                }
                category.Configuration.PersistChanges();
            }
        }

        /// <summary>
        /// Null when there is no parent tool or when the parent tool is not an
        /// IPolyAreaToolExtended.
        /// </summary>
        private IPolyAreaToolExtended ParentPolyAreaTool =>
            base.ParentTool as IPolyAreaToolExtended;

        private void InitializeComponent()
        {
            ComponentResourceManager value = new ComponentResourceManager(typeof(DistanceOptionsControl));
            btnDefault = new Button();
            lblDistance = new Label();
            numDistance = new NumericEditor();
            ((System.ComponentModel.ISupportInitialize)numDistance).BeginInit();
            SuspendLayout();

            value.ApplyResources(btnDefault, "btnDefault");
            btnDefault.Name = "btnDefault";
            btnDefault.Click += new EventHandler(btnDefault_Click);

            value.ApplyResources(lblDistance, "lblDistance");
            lblDistance.Name = "lblDistance";

            numDistance.BackColor = Color.Transparent;
            value.ApplyResources(numDistance, "numDistance");
            numDistance.MinValue = (-100.0);
            numDistance.Name = "numDistance";
            numDistance.ValueType = NumericValueType.LengthSpecial;
            numDistance.ValueChanging += new EventHandler(numDistance_ValueChanging);
            numDistance.ValueChanged += new EventHandler(numDistance_ValueChanged);

            base.Controls.Add(lblDistance);
            base.Controls.Add(numDistance);
            base.Controls.Add(btnDefault);
            base.Name = "DistanceOptionsControl";
            value.ApplyResources(this, "$this");

            ((System.ComponentModel.ISupportInitialize)numDistance).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
