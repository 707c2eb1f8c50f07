/*
 * Lets the user enter walls one at a time for the numeric-input wall tool, using a length editor,
 * an angle editor and a left/center/right wall-side choice. Each edit is sent straight to the
 * tool. The Previous and Next buttons move the tool's current wall index. Close Walls joins the
 * last wall to the first, and OK finishes the tool and then cancels it. The Close Walls button is
 * re-enabled or disabled after each index move.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Wall {
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyGUI.Controls;
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    public class ToolNumericInputControl : ToolOptionsControl {
        Label lblLength;

        NumericEditor edtLength;

        GroupBox grpReference;

        Button btnNext;

        Infragistics.Win.UltraWinEditors.UltraOptionSet optWallSide;

        Button btnCancelAll;

        NumericEditor edtAngle;

        Label lblAngle;

        Button btnCloseWalls;

        Button btnOK;

        Button btnPrevious;

        /// <summary>
        /// True only while the constructor runs. It stops the option set's change event from
        /// writing the initial side back into the tool.
        /// </summary>
        bool initializing;

        public ToolNumericInputControl() : this((NumInputWallTool)null) {
        }

        public ToolNumericInputControl(NumInputWallTool parentTool) : base(parentTool) {
            initializing = true;
            InitializeComponent();
            if (parentTool != null) {
                // The tool's side value is one above the option index, so a side value of 2
                // selects index 1. OptWallSide_ValueChanged adds the one back.
                int wallSide = (int)parentTool.CurrentWallSide;
                optWallSide.CheckedIndex = wallSide - 1;
            }
            UpdateCloseWallsButton();
            initializing = false;
        }

        public double CurrentLength {
            set {
                edtLength.Value = value;
            }
        }

        public double CurrentAngle {
            set {
                edtAngle.Value = value;
            }
        }

        /// <summary>
        /// Takes a zero-based option index directly, with no offset applied.
        /// </summary>
        public int WallSideLine {
            set {
                optWallSide.CheckedIndex = value;
            }
        }

        NumInputWallTool NumInputTool => base.ParentTool as NumInputWallTool;

        /// <summary>
        /// Enables Close Walls only when there are at least 3 walls and the current index is not
        /// strictly between the first and last wall. With 5 walls, index 2 disables the button,
        /// while index 0 or 4 enables it.
        /// </summary>
        void UpdateCloseWallsButton() {
            if (NumInputTool == null) {
                return;
            }

            bool enabled = true;
            if (NumInputTool.OwnerTool.Walls.Count < 3) {
                enabled = false;
            }

            if (NumInputTool.CurrentIndex > 0 && NumInputTool.CurrentIndex < NumInputTool.OwnerTool.Walls.Count - 1) {
                enabled = false;
            }

            btnCloseWalls.Enabled = enabled;
        }

        void EdtLength_ValueChanging(object sender, EventArgs e) {
        }

        /// <summary>
        /// Only the committed value is forwarded; the ValueChanging handlers do nothing.
        /// </summary>
        void EdtLength_ValueChanged(object sender, EventArgs e) {
            if (NumInputTool != null) {
                NumInputTool.SetCurrentLength(edtLength.Value);
            }
        }

        void EdtAngle_ValueChanging(object sender, EventArgs e) {
        }

        void EdtAngle_ValueChanged(object sender, EventArgs e) {
            if (NumInputTool != null) {
                NumInputTool.SetCurrentAngle(edtAngle.Value);
            }
        }

        void OptWallSide_ValueChanged(object sender, EventArgs e) {
            if (initializing) {
                return;
            }

            if (NumInputTool != null) {
                NumInputTool.SetCurrentWallSide((WallSideNumInput)(optWallSide.CheckedIndex + 1));
            }
        }

        /// <summary>
        /// The index changed, so the Close Walls state is refreshed, and focus goes back to the
        /// length editor for the next entry.
        /// </summary>
        void BtnNext_Click(object sender, EventArgs e) {
            if (NumInputTool != null) {
                NumInputTool.SetCurrentIndex(true);
            }

            UpdateCloseWallsButton();
            edtLength.Focus();
        }

        void BtnPrevious_Click(object sender, EventArgs e) {
            if (NumInputTool != null) {
                NumInputTool.SetCurrentIndex(false);
            }

            UpdateCloseWallsButton();
            edtLength.Focus();
        }

        void BtnCloseWalls_Click(object sender, EventArgs e) {
            if (NumInputTool != null) {
                NumInputTool.ConnectLastWithFirst();
            }

            edtLength.Focus();
        }

        void BtnCancelAll_Click(object sender, EventArgs e) {
            if (NumInputTool != null) {
                NumInputTool.CancelAll();
            }
        }

        /// <summary>
        /// Calls Finish(false) and then CancelAll on the same tool, in that order, and ignores the
        /// result of Finish.
        /// </summary>
        void BtnOK_Click(object sender, EventArgs e) {
            if (NumInputTool != null) {
                NumInputTool.Finish(false);
                NumInputTool.CancelAll();
            }
        }

        /// <summary>
        /// Length is limited to 0.01 through 10000, and angle to plus or minus 2π without rounding.
        /// The wall side starts at index 1, the middle of the three items.
        /// </summary>
        void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolNumericInputControl));
            Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem5 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem6 = new Infragistics.Win.ValueListItem();
            lblLength = new Label();
            edtLength = new NumericEditor();
            grpReference = new GroupBox();
            optWallSide = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            btnNext = new Button();
            btnPrevious = new Button();
            btnCancelAll = new Button();
            edtAngle = new NumericEditor();
            lblAngle = new Label();
            btnCloseWalls = new Button();
            btnOK = new Button();
            edtLength.BeginInit();
            grpReference.SuspendLayout();
            optWallSide.BeginInit();
            edtAngle.BeginInit();
            SuspendLayout();
            resources.ApplyResources(lblLength, "lblLength");
            lblLength.Name = "lblLength";
            edtLength.BackColor = Color.Transparent;
            edtLength.LabelVisibility = LabelVisibility.None;
            edtLength.LabelWidth = 24;
            resources.ApplyResources(edtLength, "edtLength");
            edtLength.MaxValue = 10000.0;
            edtLength.MinValue = 0.01;
            edtLength.Name = "edtLength";
            edtLength.ValueType = NumericValueType.Length;
            edtLength.ValueChanging += EdtLength_ValueChanging;
            edtLength.ValueChanged += EdtLength_ValueChanged;
            grpReference.Controls.Add(optWallSide);
            resources.ApplyResources(grpReference, "grpReference");
            grpReference.Name = "grpReference";
            grpReference.TabStop = false;
            optWallSide.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            optWallSide.CheckedIndex = 1;
            valueListItem4.DataValue = "Left";
            resources.ApplyResources(valueListItem4, "valueListItem4");
            valueListItem5.DataValue = "Center";
            resources.ApplyResources(valueListItem5, "valueListItem5");
            valueListItem6.DataValue = "Right";
            resources.ApplyResources(valueListItem6, "valueListItem6");
            optWallSide.Items.AddRange(new Infragistics.Win.ValueListItem[] { valueListItem4, valueListItem5, valueListItem6 });
            optWallSide.ItemSpacingVertical = 4;
            resources.ApplyResources(optWallSide, "optWallSide");
            optWallSide.Name = "optWallSide";
            optWallSide.ValueChanged += OptWallSide_ValueChanged;
            resources.ApplyResources(btnNext, "btnNext");
            btnNext.Name = "btnNext";
            btnNext.Click += BtnNext_Click;
            resources.ApplyResources(btnPrevious, "btnPrevious");
            btnPrevious.Name = "btnPrevious";
            btnPrevious.Click += BtnPrevious_Click;
            btnCancelAll.DialogResult = DialogResult.Cancel;
            resources.ApplyResources(btnCancelAll, "btnCancelAll");
            btnCancelAll.Name = "btnCancelAll";
            btnCancelAll.Click += BtnCancelAll_Click;
            edtAngle.BackColor = Color.Transparent;
            resources.ApplyResources(edtAngle, "edtAngle");
            edtAngle.LabelVisibility = LabelVisibility.None;
            edtAngle.LabelWidth = 24;
            edtAngle.MaxValue = 6.283185307179586;
            edtAngle.MinValue = -6.283185307179586;
            edtAngle.Name = "edtAngle";
            edtAngle.RoundValue = false;
            edtAngle.Tag = "";
            edtAngle.ValueType = NumericValueType.Angle;
            edtAngle.ValueChanging += EdtAngle_ValueChanging;
            edtAngle.ValueChanged += EdtAngle_ValueChanged;
            resources.ApplyResources(lblAngle, "lblAngle");
            lblAngle.Name = "lblAngle";
            resources.ApplyResources(btnCloseWalls, "btnCloseWalls");
            btnCloseWalls.Name = "btnCloseWalls";
            btnCloseWalls.Click += BtnCloseWalls_Click;
            btnOK.DialogResult = DialogResult.OK;
            resources.ApplyResources(btnOK, "btnOK");
            btnOK.Name = "btnOK";
            btnOK.Click += BtnOK_Click;
            Controls.Add(btnOK);
            Controls.Add(btnCloseWalls);
            Controls.Add(edtAngle);
            Controls.Add(lblAngle);
            Controls.Add(btnCancelAll);
            Controls.Add(btnPrevious);
            Controls.Add(btnNext);
            Controls.Add(grpReference);
            Controls.Add(edtLength);
            Controls.Add(lblLength);
            Name = "ToolNumericInputControl";
            resources.ApplyResources(this, "$this");
            edtLength.EndInit();
            grpReference.ResumeLayout(false);
            optWallSide.EndInit();
            edtAngle.EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
