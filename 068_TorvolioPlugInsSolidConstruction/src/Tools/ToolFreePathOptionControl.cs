/*
 * An options panel for SolidToolFree that edits a pending direction change and the segment length,
 * then passes them to the tool. The preset buttons add the signed degrees in their Tag to the
 * horizontal or vertical angle editor. btnEnter sends both angles and an optional length through
 * ChangeInputDirection and resets the editors. btnFinish closes the window and finishes the tool.
 * OnOptionsChanged and OnChangeAngleValueChanged keep the enabled editors in step with the freeze
 * and length checkboxes and the horizontal or vertical choice.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using NumericEditor = Torvolio.CyGUI.Controls.NumericEditor;
using MathUtil = Torvolio.CyMath.Util;

namespace Torvolio.PlugIns.SolidConstruction.Tools
{
    /// <summary>
    /// UI for changing the direction of a freely placed construction
    /// </summary>
    public class ToolFreePathOptionControl : ToolOptionsControl
    {
        #region Private member variables

        /// <summary>
        /// The tool being driven; it is cast from ParentTool rather than taken from the constructor
        /// argument, so it is null if ParentTool is not a SolidToolFree.
        /// </summary>
        readonly SolidToolFree freePathTool;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button btnRotRight45;
        private System.Windows.Forms.Button btnRotRight30;
        private System.Windows.Forms.Button btnRotLeft45;
        private System.Windows.Forms.Button btnRotRight90;
        private System.Windows.Forms.Button btnRotLeft30;
        private System.Windows.Forms.Button btnRotLeft90;
        private System.Windows.Forms.GroupBox grpChangeDir;
        private System.Windows.Forms.Button btnRot45Down;
        private System.Windows.Forms.Button btnRot30Down;
        private System.Windows.Forms.Button btnRot90Down;
        private System.Windows.Forms.Button btnRot45Up;
        private System.Windows.Forms.Button btnRot30Up;
        private System.Windows.Forms.Button btnRot90Up;
        /// <summary>
        /// The angle editors hold radians here: the rotation handler adds radian offsets directly
        /// to Value.
        /// </summary>
        private NumericEditor numHoriValue;
        private System.Windows.Forms.GroupBox grpHorizontal;
        private System.Windows.Forms.GroupBox grpVertical;
        private NumericEditor numVertValue;
        private System.Windows.Forms.Button btnEnter;
        /// <summary>
        /// Index 0 selects horizontal editing and index 1 vertical.
        /// </summary>
        private UltraOptionSet optChangeAngle;
        private System.Windows.Forms.CheckBox chkFreezeInputDir;
        private System.Windows.Forms.CheckBox chkInputLength;
        private NumericEditor numLength;
        private System.Windows.Forms.Button btnFinish;
        private System.Windows.Forms.GroupBox grpSegments;
        private System.Windows.Forms.CheckBox chkSegments;
        /// <summary>
        /// Designer range is 0.01 to 360; a segment length of zero reaches the tool only when
        /// chkSegments is off.
        /// </summary>
        private NumericEditor numSegmentlength;
        #endregion

        #region Constructor

        public ToolFreePathOptionControl(SolidToolFree solidToolFree) : base(solidToolFree, true)
        {
            InitializeComponent();
            freePathTool = ParentTool as SolidToolFree;
            // Assigning Checked raises CheckedChanged only if the value differs, so the explicit
            // call below syncs the enabled states in every case.
            chkFreezeInputDir.Checked = freePathTool.FreezeDirection;
            OnOptionsChanged(null, null);
        }

        #endregion

        #region Event handling

        /// <summary>
        /// Event indicating that one of the preset rotation buttons has been pressed
        /// </summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="e">Parameters of the event</param>
        void OnRotationButtonClick(object sender, EventArgs e)
        {
            Button btn;
            if ((btn = sender as Button) != null)
            {
                // Buttons are told apart only by their parent group, so a new preset button has an
                // effect only inside grpHorizontal or grpVertical.
                if (btn.Parent == grpHorizontal)
                {
                    // Tag holds signed degrees; for example, Tag "-45" on a value of 0 gives -π/4
                    // ≈ -0.785 before NormalizeAngle is applied.
                    double actualRot = MathUtil.NormalizeAngle(MathUtil.DegreesToRadians(double.Parse(btn.Tag.ToString())) + numHoriValue.Value);
                    numHoriValue.Value = actualRot;
                }
                else if (btn.Parent == grpVertical)
                {
                    // Always rotate angle in input box
                    double actualRot = MathUtil.NormalizeAngle(MathUtil.DegreesToRadians(double.Parse(btn.Tag.ToString())) + numVertValue.Value);
                    numVertValue.Value = actualRot;
                }
            }
        }

        /// <summary>
        /// Event indicating that the end of the input needs to be performed.
        /// </summary>
        /// <param name="sender">Origin of the object.</param>
        /// <param name="e">The parameters of the event.</param>
        void OnEnterClick(object sender, EventArgs e)
        {
            // With no tool there is nothing to update, so only the window is closed.
            if (freePathTool == null)
            {
                ParentForm?.Close();
                return;
            }
            freePathTool.FreezeDirection = chkFreezeInputDir.Checked;
            // A non-zero fixed length applies the direction with that length, and the window stays
            // open for more input; otherwise the direction is applied with length 0 and the window
            // closes.
            if (chkInputLength.Checked && numLength.Value != 0)
            {
                freePathTool.ChangeInputDirection(MathUtil.NormalizeAngle(numVertValue.Value), MathUtil.NormalizeAngle(numHoriValue.Value), numLength.Value);
                freePathTool.UpdateAllViews(ViewUpdateReason.NewObjects);
            }
            else
            {
                freePathTool?.ChangeInputDirection(MathUtil.NormalizeAngle(numVertValue.Value), MathUtil.NormalizeAngle(numHoriValue.Value), 0);
                var form = ParentForm as ToolOptionsWindow;
                if (form != null)
                {
                    // Cleared before closing, as in OnFinishClick, so the window does not treat
                    // this as a close by the user.
                    form.UserClosed = false;
                    form.Close();
                    freePathTool.UpdateAllViews(ViewUpdateReason.None);
                }
            }
            // Runs in both branches, even after the window has closed, so the next change starts
            // from zero offsets.
            numHoriValue.Value = 0;
            numVertValue.Value = 0;
        }

        /// <summary>
        /// Event indicating that the input type for direction changes has been changed.
        /// </summary>
        /// <param name="sender">Origin of the object.</param>
        /// <param name="e">The parameters of the event.</param>
        void OnChangeAngleValueChanged(object sender, EventArgs e)
        {
            // With a frozen direction both angle groups can be edited together. Otherwise only the
            // chosen group is enabled and the other value is zeroed, so one Enter changes a single
            // axis.
            if (chkFreezeInputDir.Checked)
            {
                grpVertical.Enabled = true;
                grpHorizontal.Enabled = true;
            }
            else
            {
                grpVertical.Enabled = optChangeAngle.CheckedIndex == 1;
                grpHorizontal.Enabled = !grpVertical.Enabled;
                if (grpVertical.Enabled) numHoriValue.Value = 0;
                else numVertValue.Value = 0;
            }
        }

        /// <summary>
        /// Event indicating that user wants to finish the input.
        /// </summary>
        /// <param name="sender">Origin of the object.</param>
        /// <param name="e">The parameters of the event.</param>
        void OnFinishClick(object sender, EventArgs e)
        {
            // The window is closed before Finish is called on the tool.
            var form = ParentForm as ToolOptionsWindow;
            if (form != null)
            {
                form.UserClosed = false;
                form.Close();
            }
            freePathTool.Finish(false);
            freePathTool.UpdateAllViews(ViewUpdateReason.None);
        }

        /// <summary>
        /// Event indicating that options have changed.
        /// </summary>
        /// <param name="sender">Origin of the object.</param>
        /// <param name="e">The parameters of the event.</param>
        void OnOptionsChanged(object sender, EventArgs e)
        {
            // Freezing disables the horizontal or vertical choice, since both groups are enabled
            // then anyway.
            optChangeAngle.Enabled = !chkFreezeInputDir.Checked;
            numLength.Enabled = chkInputLength.Checked;
            OnChangeAngleValueChanged(sender, e);
        }

        /// <summary>
        /// Event indicating that the fixed segmentation feature has been toggled.
        /// </summary>
        /// <param name="sender">Origin of the object.</param>
        /// <param name="e">The parameters of the event.</param>
        void OnSegmentsCheckedChanged(object sender, EventArgs e)
        {
            // Wired to both the checkbox and the editor's ValueChanged event, so editing the
            // length updates the tool while the box is checked; while it is unchecked, each call
            // sends 0.
            freePathTool.SegmentLength = chkSegments.Checked ? numSegmentlength.Value : 0;
        }

        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Releases the resources.
        /// </summary>
        /// <param name="disposing">Determine whether to release managed resources.</param>
        protected override void Dispose(bool disposing)
        {
            // components is disposed only when disposing is true and it is not null.
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify the contents of this method with the Code editor.
        /// </summary>
        void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolFreePathOptionControl));
            Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
            this.btnRotRight45 = new System.Windows.Forms.Button();
            this.btnRotRight30 = new System.Windows.Forms.Button();
            this.btnRotLeft45 = new System.Windows.Forms.Button();
            this.btnRotRight90 = new System.Windows.Forms.Button();
            this.btnRotLeft30 = new System.Windows.Forms.Button();
            this.btnRotLeft90 = new System.Windows.Forms.Button();
            this.grpChangeDir = new System.Windows.Forms.GroupBox();
            this.chkInputLength = new System.Windows.Forms.CheckBox();
            this.numLength = new NumericEditor();
            this.btnFinish = new System.Windows.Forms.Button();
            this.optChangeAngle = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.chkFreezeInputDir = new System.Windows.Forms.CheckBox();
            this.btnEnter = new System.Windows.Forms.Button();
            this.grpVertical = new System.Windows.Forms.GroupBox();
            this.btnRot30Up = new System.Windows.Forms.Button();
            this.numVertValue = new NumericEditor();
            this.btnRot90Down = new System.Windows.Forms.Button();
            this.btnRot45Up = new System.Windows.Forms.Button();
            this.btnRot30Down = new System.Windows.Forms.Button();
            this.btnRot45Down = new System.Windows.Forms.Button();
            this.btnRot90Up = new System.Windows.Forms.Button();
            this.grpHorizontal = new System.Windows.Forms.GroupBox();
            this.numHoriValue = new NumericEditor();
            this.grpSegments = new System.Windows.Forms.GroupBox();
            this.numSegmentlength = new NumericEditor();
            this.chkSegments = new System.Windows.Forms.CheckBox();
            this.grpChangeDir.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLength)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.optChangeAngle)).BeginInit();
            this.grpVertical.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numVertValue)).BeginInit();
            this.grpHorizontal.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numHoriValue)).BeginInit();
            this.grpSegments.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSegmentlength)).BeginInit();
            this.SuspendLayout();
            // 
            // btnRotRight45
            // 
            this.btnRotRight45.Image = ((System.Drawing.Image)(resources.GetObject("btnRotRight45.Image")));
            this.btnRotRight45.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRotRight45.Location = new System.Drawing.Point(62, 48);
            this.btnRotRight45.Name = "btnRotRight45";
            this.btnRotRight45.Size = new System.Drawing.Size(40, 23);
            this.btnRotRight45.TabIndex = 12;
            this.btnRotRight45.Tag = "45";
            this.btnRotRight45.UseVisualStyleBackColor = true;
            this.btnRotRight45.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // btnRotRight30
            // 
            this.btnRotRight30.Image = ((System.Drawing.Image)(resources.GetObject("btnRotRight30.Image")));
            this.btnRotRight30.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRotRight30.Location = new System.Drawing.Point(16, 48);
            this.btnRotRight30.Name = "btnRotRight30";
            this.btnRotRight30.Size = new System.Drawing.Size(40, 23);
            this.btnRotRight30.TabIndex = 14;
            this.btnRotRight30.Tag = "30";
            this.btnRotRight30.UseVisualStyleBackColor = true;
            this.btnRotRight30.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // btnRotLeft45
            // 
            this.btnRotLeft45.Image = ((System.Drawing.Image)(resources.GetObject("btnRotLeft45.Image")));
            this.btnRotLeft45.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRotLeft45.Location = new System.Drawing.Point(62, 19);
            this.btnRotLeft45.Name = "btnRotLeft45";
            this.btnRotLeft45.Size = new System.Drawing.Size(40, 23);
            this.btnRotLeft45.TabIndex = 11;
            this.btnRotLeft45.Tag = "-45";
            this.btnRotLeft45.UseVisualStyleBackColor = true;
            this.btnRotLeft45.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // btnRotRight90
            // 
            this.btnRotRight90.Image = ((System.Drawing.Image)(resources.GetObject("btnRotRight90.Image")));
            this.btnRotRight90.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRotRight90.Location = new System.Drawing.Point(108, 48);
            this.btnRotRight90.Name = "btnRotRight90";
            this.btnRotRight90.Size = new System.Drawing.Size(40, 23);
            this.btnRotRight90.TabIndex = 10;
            this.btnRotRight90.Tag = "90";
            this.btnRotRight90.UseVisualStyleBackColor = true;
            this.btnRotRight90.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // btnRotLeft30
            // 
            this.btnRotLeft30.Image = ((System.Drawing.Image)(resources.GetObject("btnRotLeft30.Image")));
            this.btnRotLeft30.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnRotLeft30.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRotLeft30.Location = new System.Drawing.Point(16, 19);
            this.btnRotLeft30.Name = "btnRotLeft30";
            this.btnRotLeft30.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnRotLeft30.Size = new System.Drawing.Size(40, 23);
            this.btnRotLeft30.TabIndex = 13;
            this.btnRotLeft30.TabStop = false;
            this.btnRotLeft30.Tag = "-30";
            this.btnRotLeft30.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnRotLeft30.UseCompatibleTextRendering = true;
            this.btnRotLeft30.UseVisualStyleBackColor = true;
            this.btnRotLeft30.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // btnRotLeft90
            // 
            this.btnRotLeft90.Image = ((System.Drawing.Image)(resources.GetObject("btnRotLeft90.Image")));
            this.btnRotLeft90.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnRotLeft90.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRotLeft90.Location = new System.Drawing.Point(108, 19);
            this.btnRotLeft90.Name = "btnRotLeft90";
            this.btnRotLeft90.Size = new System.Drawing.Size(40, 23);
            this.btnRotLeft90.TabIndex = 9;
            this.btnRotLeft90.Tag = "-90";
            this.btnRotLeft90.UseVisualStyleBackColor = true;
            this.btnRotLeft90.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // grpChangeDir
            // 
            this.grpChangeDir.Controls.Add(this.chkInputLength);
            this.grpChangeDir.Controls.Add(this.numLength);
            this.grpChangeDir.Controls.Add(this.btnFinish);
            this.grpChangeDir.Controls.Add(this.optChangeAngle);
            this.grpChangeDir.Controls.Add(this.chkFreezeInputDir);
            this.grpChangeDir.Controls.Add(this.btnEnter);
            this.grpChangeDir.Controls.Add(this.grpVertical);
            this.grpChangeDir.Controls.Add(this.grpHorizontal);
            this.grpChangeDir.Location = new System.Drawing.Point(3, 3);
            this.grpChangeDir.Name = "grpChangeDir";
            this.grpChangeDir.Size = new System.Drawing.Size(365, 289);
            this.grpChangeDir.TabIndex = 15;
            this.grpChangeDir.TabStop = false;
            this.grpChangeDir.Text = "Richtungsänderung";
            // 
            // chkInputLength
            // 
            this.chkInputLength.AutoSize = true;
            this.chkInputLength.Location = new System.Drawing.Point(27, 223);
            this.chkInputLength.Name = "chkInputLength";
            this.chkInputLength.Size = new System.Drawing.Size(102, 17);
            this.chkInputLength.TabIndex = 29;
            this.chkInputLength.Text = "Länge festlegen";
            this.chkInputLength.UseVisualStyleBackColor = true;
            this.chkInputLength.CheckedChanged += new System.EventHandler(this.OnOptionsChanged);
            // 
            // numLength
            // 
            this.numLength.BackColor = System.Drawing.Color.Transparent;
            this.numLength.DecimalPlaces = 0;
            this.numLength.Location = new System.Drawing.Point(260, 218);
            this.numLength.MaxValue = 100000;
            this.numLength.Name = "numLength";
            this.numLength.Size = new System.Drawing.Size(87, 22);
            this.numLength.TabIndex = 25;
            this.numLength.Value = 0;
            this.numLength.ValueType = NumericValueType.Length;
            // 
            // btnFinish
            // 
            this.btnFinish.Location = new System.Drawing.Point(62, 260);
            this.btnFinish.Name = "btnFinish";
            this.btnFinish.Size = new System.Drawing.Size(140, 23);
            this.btnFinish.TabIndex = 28;
            this.btnFinish.Text = "Eingabe abschließen";
            this.btnFinish.UseVisualStyleBackColor = true;
            this.btnFinish.Click += new System.EventHandler(this.OnFinishClick);
            // 
            // optChangeAngle
            // 
            this.optChangeAngle.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            this.optChangeAngle.CheckedIndex = 0;
            valueListItem1.CheckState = System.Windows.Forms.CheckState.Checked;
            valueListItem1.DataValue = "Default Item";
            valueListItem1.DisplayText = "Horizontal";
            valueListItem2.DataValue = "ValueListItem1";
            valueListItem2.DisplayText = "Vertikal";
            this.optChangeAngle.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2});
            this.optChangeAngle.ItemSpacingVertical = 70;
            this.optChangeAngle.Location = new System.Drawing.Point(27, 19);
            this.optChangeAngle.Name = "optChangeAngle";
            this.optChangeAngle.Size = new System.Drawing.Size(74, 171);
            this.optChangeAngle.TabIndex = 27;
            this.optChangeAngle.Text = "Horizontal";
            this.optChangeAngle.ValueChanged += new System.EventHandler(this.OnChangeAngleValueChanged);
            // 
            // chkFreezeInputDir
            // 
            this.chkFreezeInputDir.AutoSize = true;
            this.chkFreezeInputDir.Location = new System.Drawing.Point(27, 196);
            this.chkFreezeInputDir.Name = "chkFreezeInputDir";
            this.chkFreezeInputDir.Size = new System.Drawing.Size(149, 17);
            this.chkFreezeInputDir.TabIndex = 26;
            this.chkFreezeInputDir.Text = "Eingaberichtung einfrieren";
            this.chkFreezeInputDir.UseVisualStyleBackColor = true;
            this.chkFreezeInputDir.CheckedChanged += new System.EventHandler(this.OnOptionsChanged);
            // 
            // btnEnter
            // 
            this.btnEnter.Location = new System.Drawing.Point(208, 260);
            this.btnEnter.Name = "btnEnter";
            this.btnEnter.Size = new System.Drawing.Size(140, 23);
            this.btnEnter.TabIndex = 25;
            this.btnEnter.Text = "Weiter";
            this.btnEnter.UseVisualStyleBackColor = true;
            this.btnEnter.Click += new System.EventHandler(this.OnEnterClick);
            // 
            // grpVertical
            // 
            this.grpVertical.Controls.Add(this.btnRot30Up);
            this.grpVertical.Controls.Add(this.numVertValue);
            this.grpVertical.Controls.Add(this.btnRot90Down);
            this.grpVertical.Controls.Add(this.btnRot45Up);
            this.grpVertical.Controls.Add(this.btnRot30Down);
            this.grpVertical.Controls.Add(this.btnRot45Down);
            this.grpVertical.Controls.Add(this.btnRot90Up);
            this.grpVertical.Location = new System.Drawing.Point(107, 104);
            this.grpVertical.Name = "grpVertical";
            this.grpVertical.Size = new System.Drawing.Size(246, 79);
            this.grpVertical.TabIndex = 24;
            this.grpVertical.TabStop = false;
            this.grpVertical.Text = "Winkel";
            // 
            // btnRot30Up
            // 
            this.btnRot30Up.Image = ((System.Drawing.Image)(resources.GetObject("btnRot30Up.Image")));
            this.btnRot30Up.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRot30Up.Location = new System.Drawing.Point(15, 19);
            this.btnRot30Up.Name = "btnRot30Up";
            this.btnRot30Up.Size = new System.Drawing.Size(41, 23);
            this.btnRot30Up.TabIndex = 20;
            this.btnRot30Up.Tag = "30";
            this.btnRot30Up.UseVisualStyleBackColor = true;
            this.btnRot30Up.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // numVertValue
            // 
            this.numVertValue.BackColor = System.Drawing.Color.Transparent;
            this.numVertValue.DecimalPlaces = 0;
            this.numVertValue.Location = new System.Drawing.Point(153, 20);
            this.numVertValue.MaxValue = 360;
            this.numVertValue.Name = "numVertValue";
            this.numVertValue.Size = new System.Drawing.Size(87, 22);
            this.numVertValue.TabIndex = 24;
            this.numVertValue.Value = 0;
            this.numVertValue.ValueType = NumericValueType.Angle;
            // 
            // btnRot90Down
            // 
            this.btnRot90Down.Image = ((System.Drawing.Image)(resources.GetObject("btnRot90Down.Image")));
            this.btnRot90Down.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRot90Down.Location = new System.Drawing.Point(107, 47);
            this.btnRot90Down.Name = "btnRot90Down";
            this.btnRot90Down.Size = new System.Drawing.Size(41, 23);
            this.btnRot90Down.TabIndex = 15;
            this.btnRot90Down.Tag = "-90";
            this.btnRot90Down.UseVisualStyleBackColor = true;
            this.btnRot90Down.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // btnRot45Up
            // 
            this.btnRot45Up.Image = ((System.Drawing.Image)(resources.GetObject("btnRot45Up.Image")));
            this.btnRot45Up.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRot45Up.Location = new System.Drawing.Point(61, 19);
            this.btnRot45Up.Name = "btnRot45Up";
            this.btnRot45Up.Size = new System.Drawing.Size(41, 23);
            this.btnRot45Up.TabIndex = 19;
            this.btnRot45Up.Tag = "45";
            this.btnRot45Up.UseVisualStyleBackColor = true;
            this.btnRot45Up.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // btnRot30Down
            // 
            this.btnRot30Down.Image = ((System.Drawing.Image)(resources.GetObject("btnRot30Down.Image")));
            this.btnRot30Down.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRot30Down.Location = new System.Drawing.Point(15, 47);
            this.btnRot30Down.Name = "btnRot30Down";
            this.btnRot30Down.Size = new System.Drawing.Size(41, 23);
            this.btnRot30Down.TabIndex = 17;
            this.btnRot30Down.Tag = "-30";
            this.btnRot30Down.UseVisualStyleBackColor = true;
            this.btnRot30Down.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // btnRot45Down
            // 
            this.btnRot45Down.Image = ((System.Drawing.Image)(resources.GetObject("btnRot45Down.Image")));
            this.btnRot45Down.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRot45Down.Location = new System.Drawing.Point(61, 47);
            this.btnRot45Down.Name = "btnRot45Down";
            this.btnRot45Down.Size = new System.Drawing.Size(41, 23);
            this.btnRot45Down.TabIndex = 16;
            this.btnRot45Down.Tag = "-45";
            this.btnRot45Down.UseVisualStyleBackColor = true;
            this.btnRot45Down.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // btnRot90Up
            // 
            this.btnRot90Up.Image = ((System.Drawing.Image)(resources.GetObject("btnRot90Up.Image")));
            this.btnRot90Up.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnRot90Up.Location = new System.Drawing.Point(107, 19);
            this.btnRot90Up.Name = "btnRot90Up";
            this.btnRot90Up.Size = new System.Drawing.Size(41, 23);
            this.btnRot90Up.TabIndex = 18;
            this.btnRot90Up.Tag = "90";
            this.btnRot90Up.UseVisualStyleBackColor = true;
            this.btnRot90Up.Click += new System.EventHandler(this.OnRotationButtonClick);
            // 
            // grpHorizontal
            // 
            this.grpHorizontal.Controls.Add(this.btnRotLeft30);
            this.grpHorizontal.Controls.Add(this.numHoriValue);
            this.grpHorizontal.Controls.Add(this.btnRotLeft45);
            this.grpHorizontal.Controls.Add(this.btnRotRight90);
            this.grpHorizontal.Controls.Add(this.btnRotRight30);
            this.grpHorizontal.Controls.Add(this.btnRotRight45);
            this.grpHorizontal.Controls.Add(this.btnRotLeft90);
            this.grpHorizontal.Location = new System.Drawing.Point(107, 19);
            this.grpHorizontal.Name = "grpHorizontal";
            this.grpHorizontal.Size = new System.Drawing.Size(246, 79);
            this.grpHorizontal.TabIndex = 23;
            this.grpHorizontal.TabStop = false;
            this.grpHorizontal.Text = "Winkel";
            // 
            // numHoriValue
            // 
            this.numHoriValue.BackColor = System.Drawing.Color.Transparent;
            this.numHoriValue.DecimalPlaces = 0;
            this.numHoriValue.Location = new System.Drawing.Point(154, 20);
            this.numHoriValue.MaxValue = 360;
            this.numHoriValue.Name = "numHoriValue";
            this.numHoriValue.Size = new System.Drawing.Size(87, 22);
            this.numHoriValue.TabIndex = 22;
            this.numHoriValue.Value = 0;
            this.numHoriValue.ValueType = NumericValueType.Angle;
            // 
            // grpSegments
            // 
            this.grpSegments.Controls.Add(this.chkSegments);
            this.grpSegments.Controls.Add(this.numSegmentlength);
            this.grpSegments.Location = new System.Drawing.Point(3, 299);
            this.grpSegments.Name = "grpSegments";
            this.grpSegments.Size = new System.Drawing.Size(365, 56);
            this.grpSegments.TabIndex = 16;
            this.grpSegments.TabStop = false;
            this.grpSegments.Text = "Segmentierung";
            // 
            // numSegmentlength
            // 
            this.numSegmentlength.BackColor = System.Drawing.Color.Transparent;
            this.numSegmentlength.Location = new System.Drawing.Point(260, 23);
            this.numSegmentlength.MaxValue = 360;
            this.numSegmentlength.MinValue = 0.01;
            this.numSegmentlength.Name = "numSegmentlength";
            this.numSegmentlength.Size = new System.Drawing.Size(87, 22);
            this.numSegmentlength.TabIndex = 23;
            this.numSegmentlength.Value = 0.01;
            this.numSegmentlength.ValueType = NumericValueType.Length;
            this.numSegmentlength.ValueChanged += new System.EventHandler(this.OnSegmentsCheckedChanged);
            // 
            // chkSegments
            // 
            this.chkSegments.AutoSize = true;
            this.chkSegments.Location = new System.Drawing.Point(27, 25);
            this.chkSegments.Name = "chkSegments";
            this.chkSegments.Size = new System.Drawing.Size(126, 17);
            this.chkSegments.TabIndex = 24;
            this.chkSegments.Text = "Feste Segmentlänge:";
            this.chkSegments.UseVisualStyleBackColor = true;
            this.chkSegments.CheckedChanged += new System.EventHandler(this.OnSegmentsCheckedChanged);
            // 
            // ToolFreePathOptionControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpSegments);
            this.Controls.Add(this.grpChangeDir);
            this.Name = "ToolFreePathOptionControl";
            this.Size = new System.Drawing.Size(371, 367);
            this.grpChangeDir.ResumeLayout(false);
            this.grpChangeDir.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLength)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.optChangeAngle)).EndInit();
            this.grpVertical.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numVertValue)).EndInit();
            this.grpHorizontal.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numHoriValue)).EndInit();
            this.grpSegments.ResumeLayout(false);
            this.grpSegments.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSegmentlength)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
