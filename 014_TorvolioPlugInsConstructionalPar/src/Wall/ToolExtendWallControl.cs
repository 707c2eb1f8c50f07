/*
 * Shows a single length editor and an OK button for the extend-wall tool, with the tool attached
 * at construction. Every change to the editor moves the tool's second wall point along the tool's
 * extend direction. The OK button asks the tool to finish and then pops it off the document's tool
 * stack, unless the finish result counts as a failure.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Wall {
    using Torvolio.CyCore;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyGUI.Controls;
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    public class ToolExtendWallControl : ToolOptionsControl {
        Label lblLength;

        NumericEditor edtLength;

        Button btnOk;

        public ToolExtendWallControl() : this((ExtendWallTool)null) {
        }

        public ToolExtendWallControl(ExtendWallTool parentTool) : base(parentTool) {
            InitializeComponent();
        }

        public double CurrentLength {
            set {
                edtLength.Value = value;
            }
        }

        /// <summary>
        /// Null when the control was built without a tool, or for a tool of another type. Each
        /// handler checks for this first.
        /// </summary>
        ExtendWallTool ExtendTool => base.ParentTool as ExtendWallTool;

        /// <summary>
        /// Recomputes the end point as start plus length times direction. For example, start
        /// (0,0,0), direction (1,0,0) and length 2.5 give (2.5,0,0).
        /// </summary>
        void EdtLength_ValueChanging(object sender, EventArgs e) {
            if (ExtendTool != null) {
                ExtendTool.WallPoint2 = ExtendTool.WallStartPoint + edtLength.Value * ExtendTool.ExtendDirection;
            }
        }

        void EdtLength_ValueChanged(object sender, EventArgs e) {
            if (ExtendTool != null) {
                ExtendTool.WallPoint2 = ExtendTool.WallStartPoint + edtLength.Value * ExtendTool.ExtendDirection;
            }
        }

        /// <summary>
        /// Finish(false) runs first so that its result can decide whether the stack is popped.
        /// </summary>
        void BtnOk_Click(object sender, EventArgs e) {
            if (ExtendTool != null) {
                Tool.Result result = ExtendTool.Finish(false);
                ToolStack toolStack = ParentTool.Document.ToolStack;
                // The result is compared by kind, not by value, so any result in the Failed group
                // leaves the tool on the stack.
                if (toolStack != null && ToolStack.Kind(result) != ToolStack.Kind(Tool.Result.Failed)) {
                    toolStack.Pop(result);
                }
            }
        }

        void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolExtendWallControl));
            lblLength = new Label();
            edtLength = new NumericEditor();
            btnOk = new Button();
            edtLength.BeginInit();
            SuspendLayout();
            resources.ApplyResources(lblLength, "lblLength");
            lblLength.Name = "lblLength";
            edtLength.BackColor = Color.Transparent;
            edtLength.LabelVisibility = LabelVisibility.None;
            resources.ApplyResources(edtLength, "edtLength");
            edtLength.Name = "edtLength";
            edtLength.ValueType = NumericValueType.Length;
            edtLength.ValueChanging += EdtLength_ValueChanging;
            edtLength.ValueChanged += EdtLength_ValueChanged;
            resources.ApplyResources(btnOk, "btnOk");
            btnOk.Name = "btnOk";
            btnOk.Click += BtnOk_Click;
            Controls.Add(btnOk);
            Controls.Add(edtLength);
            Controls.Add(lblLength);
            Name = "ToolExtendWallControl";
            resources.ApplyResources(this, "$this");
            edtLength.EndInit();
            ResumeLayout(false);
        }
    }
}
