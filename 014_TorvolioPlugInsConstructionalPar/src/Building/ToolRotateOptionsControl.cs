using System;
using System.Windows.Forms;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
    /// <summary>
    /// Options panel of the <see cref="RotateBuildingTool"/>: shows the angle the mouse gives and
    /// lets the user type it; OK finishes the tool with that angle.
    /// </summary>
    public class ToolRotateOptionsControl : ToolOptionsControl
    {
        private NumericEditor numAngle;
        private Button btnOk;
        private bool settingAngle;

        public ToolRotateOptionsControl(Tool parentTool) : base(parentTool)
        {
            InitializeComponent();
        }

        /// <summary>
        /// Write-only: the angle (radians) the tool computed from the mouse; it is shown without
        /// being written back to the tool.
        /// </summary>
        public double CurrentAngle
        {
            set
            {
                settingAngle = true;
                numAngle.Value = value;
                settingAngle = false;
            }
        }

        private void numAngle_ValueChanged(object sender, EventArgs e)
        {
            if (settingAngle)
                return;
            RotateBuildingTool tool = ParentTool as RotateBuildingTool;
            if (tool != null)
                tool.CurrentAngle = numAngle.Value;
        }

        /// <summary>
        /// Finishes the tool as the move panel does: popped only when Finish reports neither Abort
        /// nor GoOn.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            if (ParentTool != null)
            {
                Tool.Result result = ParentTool.Finish(false);
                ToolStack toolStack = ParentTool.Document.ToolStack;
                if ((toolStack != null) && (result != Tool.Result.Abort) && (result != Tool.Result.GoOn))
                {
                    toolStack.Pop(result);
                }
            }
        }

        private void InitializeComponent()
        {
            this.numAngle = new NumericEditor();
            this.btnOk = new Button();
            ((System.ComponentModel.ISupportInitialize)(this.numAngle)).BeginInit();
            this.SuspendLayout();
            // 
            // numAngle
            // 
            this.numAngle.BackColor = System.Drawing.Color.Transparent;
            this.numAngle.Location = new System.Drawing.Point(4, 4);
            this.numAngle.Size = new System.Drawing.Size(120, 21);
            this.numAngle.MinValue = -2 * Math.PI;
            this.numAngle.MaxValue = 2 * Math.PI;
            this.numAngle.Name = "numAngle";
            this.numAngle.Value = 0;
            this.numAngle.ValueType = NumericValueType.Angle;
            this.numAngle.ValueChanged += new EventHandler(this.numAngle_ValueChanged);
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(130, 3);
            this.btnOk.Size = new System.Drawing.Size(40, 23);
            this.btnOk.Name = "btnOk";
            this.btnOk.Text = "OK";
            this.btnOk.Click += new EventHandler(this.btnOk_Click);
            // 
            // ToolRotateOptionsControl
            // 
            this.Controls.Add(this.numAngle);
            this.Controls.Add(this.btnOk);
            this.Name = "ToolRotateOptionsControl";
            this.Size = new System.Drawing.Size(176, 30);
            ((System.ComponentModel.ISupportInitialize)(this.numAngle)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
