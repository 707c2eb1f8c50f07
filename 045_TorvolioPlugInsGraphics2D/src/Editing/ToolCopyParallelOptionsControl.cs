/*
 * Options panel for ToolCopyParallel that edits the number of copies, the distance and the
 * distance increase. FillDialog loads the editors from the options while m_Updating is set, so the
 * change handlers don't write those values back. Each editor has a ValueChanging and a
 * ValueChanged handler, and both write the value to the options and refresh the tool's cursor, so
 * the preview follows typing as well as committed values. The OK button finishes the tool, and the
 * default button stores the current values in the tool's configuration category and persists them.
 * The parameterless constructor passes null tool and options, and the value handlers then return
 * early.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.PlugIns.Graphics2D.Editing
{
    // General surface of a tool option
    public class ToolCopyParallelOptionsControl : ToolOptionsControl
    {
        /// <summary>
        /// May be null, through the parameterless constructor; FillDialog and every value handler
        /// check it first.
        /// </summary>
        private readonly ToolCopyParallelOptions m_Options = null;
        private Button btnOk;
        private GroupBox grpCopies;
        private Label lblIncreaseDistance;
        private Label lblDistance;
        private Label lblQuantity;
        private NumericEditor numIncreaseDistance;
        private NumericEditor numDistance;
        private NumericEditor numQuantity;
        /// <summary>
        /// Set only while FillDialog loads the editors, so the editors' change events are not
        /// copied back into the options.
        /// </summary>
        private bool m_Updating = false;
        private Button btnDefault;

		public ToolCopyParallelOptionsControl() : this((ToolCopyParallel)null, (ToolCopyParallelOptions)null)
		{ }

        public ToolCopyParallelOptionsControl(ToolCopyParallel parentTool, ToolCopyParallelOptions options) : base(parentTool)
        {
            this.InitializeComponent();
            this.m_Options = options;
            this.FillDialog();
        }

        /// <summary>
        /// Null when the parent tool is not a ToolCopyParallel.
        /// </summary>
        private ToolCopyParallel Tool
        {
            get { return this.ParentTool as ToolCopyParallel; }
        }

        private void FillDialog()
        {
            if (this.m_Options == null) return;

            this.m_Updating = true;

            this.numQuantity.Value = this.m_Options.NumberOfCopies;
            this.numDistance.Value = this.m_Options.Distance;
            this.numIncreaseDistance.Value = this.m_Options.IncreaseDistance;

            this.m_Updating = false;
        }

		private void UpdateTool()
		{
            this.Tool.UpdateCursor();
		}

		/// <summary>
		/// Ends the tool by calling Finish with false, if a parent tool is set.
		/// </summary>
		private void OnClickOk(object sender, System.EventArgs e)
		{
            if (this.ParentTool != null)
                this.ParentTool.Finish(false);
		}

        private void OnValueChanging_Quantity(object sender, System.EventArgs e)
        {
            if (this.m_Updating) return;
            if (this.m_Options == null) return;
            // The cast drops the fraction, so 2.7 becomes 2; the editor's MinValue of 1 keeps the
            // count at least 1.
            this.m_Options.NumberOfCopies = (int)this.numQuantity.Value;
            this.UpdateTool();
        }

		private void OnValueChanged_Quantity(object sender, System.EventArgs e)
		{
            if (this.m_Updating) return;
            if (this.m_Options == null) return;
            this.m_Options.NumberOfCopies = (int)this.numQuantity.Value;
            this.UpdateTool();
        }

        private void OnValueChanging_Distance(object sender, System.EventArgs e)
        {
            if (this.m_Updating) return;
            if (this.m_Options == null) return;
            this.m_Options.Distance = this.numDistance.Value;
            this.UpdateTool();
        }

		private void OnValueChanged_Distance(object sender, System.EventArgs e)
		{
            if (this.m_Updating) return;
            if (this.m_Options == null) return;
            this.m_Options.Distance = this.numDistance.Value;
            this.UpdateTool();
        }

        private void OnValueChanging_IncreaseDistance(object sender, System.EventArgs e)
        {
            if (this.m_Updating) return;
            if (this.m_Options == null) return;
            this.m_Options.IncreaseDistance = this.numIncreaseDistance.Value;
            this.UpdateTool();
        }

		private void OnValueChanged_IncreaseDistance(object sender, System.EventArgs e)
		{
            if (this.m_Updating) return;
            if (this.m_Options == null) return;
            this.m_Options.IncreaseDistance = this.numIncreaseDistance.Value;
            this.UpdateTool();
        }

        /// <summary>
        /// Saves the current option values under the keys NumberOfCopies, Distance and
        /// IncreaseDistance in the tool's configuration category, then persists the configuration;
        /// does nothing without a ToolCopyParallel.
        /// </summary>
        private void OnClickDefaultValues(object sender, System.EventArgs e)
        {
            ToolCopyParallel tool = this.Tool;
            if (tool != null)
            {
                string catName = GlobalConfig.GetCategoryName(CyConfigCategoryType.Tool, tool);
                CyConfigCategory cat = GlobalConfig.Categories[catName, true];
                if (cat != null)
                {
                    cat.SetValue("NumberOfCopies", this.m_Options.NumberOfCopies);
                    cat.SetValue("Distance", this.m_Options.Distance);
                    cat.SetValue("IncreaseDistance", this.m_Options.IncreaseDistance);
                    cat.Configuration.PersistChanges();
                }
            }
        }

        /// <summary>
        /// Both distance editors are length values with a minimum of -100; the quantity editor has
        /// a minimum of 1 and no length type.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ToolCopyParallelOptionsControl));
            this.btnOk = new Button();
            this.grpCopies = new GroupBox();
            this.lblIncreaseDistance = new Label();
            this.lblDistance = new Label();
            this.lblQuantity = new Label();
            this.numIncreaseDistance = new NumericEditor();
            this.numDistance = new NumericEditor();
            this.numQuantity = new NumericEditor();
            this.btnDefault = new Button();
            this.grpCopies.SuspendLayout();
            ((ISupportInitialize)(this.numIncreaseDistance)).BeginInit();
            ((ISupportInitialize)(this.numDistance)).BeginInit();
            ((ISupportInitialize)(this.numQuantity)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            resources.ApplyResources(this.btnOk, "btnOk");
            this.btnOk.Name = "btnOk";
            this.btnOk.Click += new EventHandler(this.OnClickOk);
            // 
            // grpCopies
            // 
            this.grpCopies.Controls.Add(this.lblIncreaseDistance);
            this.grpCopies.Controls.Add(this.lblDistance);
            this.grpCopies.Controls.Add(this.lblQuantity);
            this.grpCopies.Controls.Add(this.numIncreaseDistance);
            this.grpCopies.Controls.Add(this.numDistance);
            this.grpCopies.Controls.Add(this.numQuantity);
            resources.ApplyResources(this.grpCopies, "grpCopies");
            this.grpCopies.Name = "grpCopies";
            this.grpCopies.TabStop = false;
            // 
            // lblIncreaseDistance
            // 
            resources.ApplyResources(this.lblIncreaseDistance, "lblIncreaseDistance");
            this.lblIncreaseDistance.Name = "lblIncreaseDistance";
            // 
            // lblDistance
            // 
            resources.ApplyResources(this.lblDistance, "lblDistance");
            this.lblDistance.Name = "lblDistance";
            // 
            // lblQuantity
            // 
            resources.ApplyResources(this.lblQuantity, "lblQuantity");
            this.lblQuantity.Name = "lblQuantity";
            // 
            // numIncreaseDistance
            // 
            this.numIncreaseDistance.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numIncreaseDistance, "numIncreaseDistance");
            this.numIncreaseDistance.MinValue = -100D;
            this.numIncreaseDistance.Name = "numIncreaseDistance";
            this.numIncreaseDistance.ValueType = NumericValueType.Length;
            this.numIncreaseDistance.ValueChanging += new EventHandler(this.OnValueChanging_IncreaseDistance);
            this.numIncreaseDistance.ValueChanged += new EventHandler(this.OnValueChanged_IncreaseDistance);
            // 
            // numDistance
            // 
            this.numDistance.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numDistance, "numDistance");
            this.numDistance.MinValue = -100D;
            this.numDistance.Name = "numDistance";
            this.numDistance.ValueType = NumericValueType.Length;
            this.numDistance.ValueChanging += new EventHandler(this.OnValueChanging_Distance);
            this.numDistance.ValueChanged += new EventHandler(this.OnValueChanged_Distance);
            // 
            // numQuantity
            // 
            this.numQuantity.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numQuantity, "numQuantity");
            this.numQuantity.MinValue = 1D;
            this.numQuantity.Name = "numQuantity";
            this.numQuantity.ValueChanging += new EventHandler(this.OnValueChanging_Quantity);
            this.numQuantity.ValueChanged += new EventHandler(this.OnValueChanged_Quantity);
            // 
            // btnDefault
            // 
            resources.ApplyResources(this.btnDefault, "btnDefault");
            this.btnDefault.Name = "btnDefault";
            this.btnDefault.Click += new EventHandler(this.OnClickDefaultValues);
            // 
            // ToolCopyParallelOptionsControl
            // 
            this.Controls.Add(this.btnDefault);
            this.Controls.Add(this.grpCopies);
            this.Controls.Add(this.btnOk);
            this.Name = "ToolCopyParallelOptionsControl";
            resources.ApplyResources(this, "$this");
            this.grpCopies.ResumeLayout(false);
            this.grpCopies.PerformLayout();
            ((ISupportInitialize)(this.numIncreaseDistance)).EndInit();
            ((ISupportInitialize)(this.numDistance)).EndInit();
            ((ISupportInitialize)(this.numQuantity)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
