/*
 * Shows the panel-matrix tool's options: counts of cells in each direction, gaps between cells, a
 * clip-at-crease checkbox and a button that opens the panel properties. UpdateGUI copies the
 * tool's values into the editors. Every edit runs UpdateTool, which writes all of the values back
 * to the tool and makes it refresh its views.
 */
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.Windows.Forms;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.PlugIns.RoofConstruction.RoofPanels
{
    public class PanelMatrixOptionsControl : ToolOptionsControl
    {
        /// <summary>
        /// Set while UpdateGUI writes into the editors, so the change events those writes raise do
        /// not push half-loaded values back into the tool.
        /// </summary>
        private bool updating;

        private System.Windows.Forms.GroupBox grpModules;
        private System.Windows.Forms.Button btnProperties;

        private NumericEditor numCountY;
        private NumericEditor numCountX;

        private System.Windows.Forms.Label lblCountX;
        private System.Windows.Forms.Label lblCountY;

        private System.Windows.Forms.GroupBox grpDistances;
        private System.Windows.Forms.Label lblDistanceY;
        private System.Windows.Forms.Label lblDistanceX;

        private NumericEditor numDistanceY;
        private NumericEditor numDistanceX;

        private System.Windows.Forms.CheckBox chkClipAtCrease;
        private System.Windows.Forms.Label lblSign1;

        public PanelMatrixOptionsControl() : this(null)
        {
        }

        public PanelMatrixOptionsControl(Tool parentTool) : base(parentTool)
        {
            InitializeComponent();
            // Shrinks the control by the checkbox's height and disables the checkbox, so
            // clip-at-crease cannot be changed here. The checkbox still receives the tool's stored
            // value.
            Height -= chkClipAtCrease.Height;
            chkClipAtCrease.Enabled = false;
            UpdateGUI();
        }

        private PanelMatrixTool Tool => ParentTool as PanelMatrixTool;

        private void UpdateGUI()
        {
            updating = true;
            try
            {
                PanelMatrixTool panelMatrixTool = Tool;
                if (panelMatrixTool == null)
                    return;

                numCountX.Value = panelMatrixTool.CountX;
                numCountY.Value = panelMatrixTool.CountY;

                numDistanceX.Value = panelMatrixTool.DistanceX;
                numDistanceY.Value = panelMatrixTool.DistanceY;

                chkClipAtCrease.Checked = panelMatrixTool.ClipAtCrease;
            }
            finally
            {
                updating = false;
            }
        }

        /// <summary>
        /// Writes every option, not only the edited one, then refreshes the views. The counts are
        /// truncated to int, and the count editors have a MinValue of 1.
        /// </summary>
        private void UpdateTool()
        {
            PanelMatrixTool panelMatrixTool = Tool;
            if (panelMatrixTool == null)
                return;

            panelMatrixTool.CountX = (int)numCountX.Value;
            panelMatrixTool.CountY = (int)numCountY.Value;

            panelMatrixTool.DistanceX = numDistanceX.Value;
            panelMatrixTool.DistanceY = numDistanceY.Value;

            panelMatrixTool.ClipAtCrease = chkClipAtCrease.Checked;

            panelMatrixTool.UpdateAllViews();
        }

        /// <summary>
        /// Shared handler for ValueChanging, ValueChanged and CheckedChanged, so the tool follows a
        /// value while it is still being edited. Events raised during UpdateGUI are ignored.
        /// </summary>
        private void UpdateTool(object sender, EventArgs e)
        {
            if (updating)
                return;

            UpdateTool();
        }

        /// <summary>
        /// Opens the tool's property dialog for the panel type.
        /// </summary>
        private void OnPropertiesClick(object sender, EventArgs e)
        {
            Tool.Menu_PropertiesClick(sender, new DialogEventArgs());
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(PanelMatrixOptionsControl));
            grpModules = new System.Windows.Forms.GroupBox();
            btnProperties = new System.Windows.Forms.Button();
            lblSign1 = new System.Windows.Forms.Label();
            lblCountY = new System.Windows.Forms.Label();
            lblCountX = new System.Windows.Forms.Label();
            numCountY = new NumericEditor();
            numCountX = new NumericEditor();
            grpDistances = new System.Windows.Forms.GroupBox();
            lblDistanceY = new System.Windows.Forms.Label();
            lblDistanceX = new System.Windows.Forms.Label();
            numDistanceY = new NumericEditor();
            numDistanceX = new NumericEditor();
            chkClipAtCrease = new System.Windows.Forms.CheckBox();
            grpModules.SuspendLayout();
            ((ISupportInitialize)numCountY).BeginInit();
            ((ISupportInitialize)numCountX).BeginInit();
            grpDistances.SuspendLayout();
            ((ISupportInitialize)numDistanceY).BeginInit();
            ((ISupportInitialize)numDistanceX).BeginInit();
            SuspendLayout();
            // 
            // grpModules
            // 
            grpModules.Controls.Add(btnProperties);
            grpModules.Controls.Add(lblSign1);
            grpModules.Controls.Add(lblCountY);
            grpModules.Controls.Add(lblCountX);
            grpModules.Controls.Add(numCountY);
            grpModules.Controls.Add(numCountX);
            resources.ApplyResources(grpModules, "grpModules");
            grpModules.Name = "grpModules";
            grpModules.TabStop = false;
            // 
            // btnProperties
            // 
            resources.ApplyResources(btnProperties, "btnProperties");
            btnProperties.Name = "btnProperties";
            btnProperties.UseVisualStyleBackColor = true;
            btnProperties.Click += OnPropertiesClick;
            // 
            // lblSign1
            // 
            resources.ApplyResources(lblSign1, "lblSign1");
            lblSign1.Name = "lblSign1";
            // 
            // lblCountY
            // 
            resources.ApplyResources(lblCountY, "lblCountY");
            lblCountY.Name = "lblCountY";
            // 
            // lblCountX
            // 
            resources.ApplyResources(lblCountX, "lblCountX");
            lblCountX.Name = "lblCountX";
            // 
            // numCountY
            // 
            numCountY.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(numCountY, "numCountY");
            numCountY.MinValue = 1D;
            numCountY.Name = "numCountY";
            numCountY.ValueChanging += UpdateTool;
            numCountY.ValueChanged += UpdateTool;
            // 
            // numCountX
            // 
            numCountX.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(numCountX, "numCountX");
            numCountX.MinValue = 1D;
            numCountX.Name = "numCountX";
            numCountX.ValueChanging += UpdateTool;
            numCountX.ValueChanged += UpdateTool;
            // 
            // grpDistances
            // 
            grpDistances.Controls.Add(lblDistanceY);
            grpDistances.Controls.Add(lblDistanceX);
            grpDistances.Controls.Add(numDistanceY);
            grpDistances.Controls.Add(numDistanceX);
            resources.ApplyResources(grpDistances, "grpDistances");
            grpDistances.Name = "grpDistances";
            grpDistances.TabStop = false;
            // 
            // lblDistanceY
            // 
            resources.ApplyResources(lblDistanceY, "lblDistanceY");
            lblDistanceY.Name = "lblDistanceY";
            // 
            // lblDistanceX
            // 
            resources.ApplyResources(lblDistanceX, "lblDistanceX");
            lblDistanceX.Name = "lblDistanceX";
            // 
            // numDistanceY
            // 
            numDistanceY.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(numDistanceY, "numDistanceY");
            numDistanceY.Name = "numDistanceY";
            numDistanceY.ValueType = NumericValueType.Factor;
            numDistanceY.ValueChanging += UpdateTool;
            numDistanceY.ValueChanged += UpdateTool;
            // 
            // numDistanceX
            // 
            numDistanceX.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(numDistanceX, "numDistanceX");
            numDistanceX.Name = "numDistanceX";
            numDistanceX.ValueType = NumericValueType.Factor;
            numDistanceX.ValueChanging += UpdateTool;
            numDistanceX.ValueChanged += UpdateTool;
            // 
            // chkClipAtCrease
            // 
            resources.ApplyResources(chkClipAtCrease, "chkClipAtCrease");
            chkClipAtCrease.Name = "chkClipAtCrease";
            chkClipAtCrease.UseVisualStyleBackColor = true;
            chkClipAtCrease.CheckedChanged += UpdateTool;
            // 
            // PanelMatrixOptionsControl
            // 
            Controls.Add(chkClipAtCrease);
            Controls.Add(grpDistances);
            Controls.Add(grpModules);
            Name = "PanelMatrixOptionsControl";
            resources.ApplyResources(this, "$this");
            grpModules.ResumeLayout(false);
            grpModules.PerformLayout();
            ((ISupportInitialize)numCountY).EndInit();
            ((ISupportInitialize)numCountX).EndInit();
            grpDistances.ResumeLayout(false);
            grpDistances.PerformLayout();
            ((ISupportInitialize)numDistanceY).EndInit();
            ((ISupportInitialize)numDistanceX).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion
    }
}
