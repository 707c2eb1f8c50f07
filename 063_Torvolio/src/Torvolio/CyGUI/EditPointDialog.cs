/*
 * A dialog for editing the coordinates of a single 2D or 3D point, with an X, Y and Z numeric
 * editor each limited to -1000..1000. The caller's point is kept, and a clone is what the dialog
 * edits. UpdateDialogData moves values between the clone and the editors in either direction, and
 * every value change saves the editors into the clone. The caller's point is overwritten from the
 * clone only when the dialog finishes with OK, so cancelling leaves it untouched.
 */
using System;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Infragistics.Win.Misc;
using Label = System.Windows.Forms.Label;
using ResourceManager = System.Resources.ResourceManager;

namespace Torvolio.CyGUI
{
    public class EditPointDialog : CyDialog
    {
        /// <summary>
        /// The first field of each pair is the caller's point, written back only on OK; the second
        /// is the working clone that the editors read and write.
        /// </summary>
        private Vector2 point2D, point2DCopy;
        private Vector3 point3D, point3DCopy;
        private UltraGroupBox grpCoordinates;
        private NumericEditor numX;
        private Label lblX;
        private NumericEditor numY;
        private NumericEditor numZ;
        private Label lblY;
        private Label lblZ;
        private System.ComponentModel.IContainer components;

        public EditPointDialog() : base(DialogCreateFlags.HelpButton)
        {
            InitializeComponent();

            initiallyFocusedControl = numX;
        }

        public EditPointDialog(Vector2 point) : this()
        {
            point2D = point;
            // Cloning keeps live edits away from the caller's object until the dialog is
            // confirmed.
            point2DCopy = (Vector2)point.Clone();
        }
        public EditPointDialog(Vector3 point) : this()
        {
            point3D = point;
            point3DCopy = (Vector3)point.Clone();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();

            base.Dispose(disposing);
        }

        public string Title { set { Text = value; } }

        public Vector2 Point2D
        {
            get { return point2DCopy; }
            set
            {
                point2DCopy = value;
                // Only one copy is non-null at a time, which picks 2D or 3D mode for the load,
                // save and Z-enable logic. For example, setting a 3D point after constructing with
                // a 2D one makes the dialog edit X, Y and Z.
                if (point2DCopy != null) point3DCopy = null;
            }
        }
        public Vector3 Point3D
        {
            get { return point3DCopy; }
            set
            {
                point3DCopy = value;
                if (point3DCopy != null) point2DCopy = null;
            }
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // The flag stops nested calls, since the ValueChanged handler calls back in. With no
            // point at all the result is NoOperation, and OnFinishingDialog then cancels an OK.
            if (updatingDialogData || (point2DCopy == null && point3DCopy == null))
                return UpdateDialogDataResult.NoOperation;

            updatingDialogData = true;

            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                // In the save direction Z is ignored for a 2D point, and the result is always
                // DataValidated because no range check is made here.
                if (point2DCopy != null)
                {
                    point2DCopy.x = numX.Value;
                    point2DCopy.y = numY.Value;
                }
                else if (point3DCopy != null)
                {
                    point3DCopy.x = numX.Value;
                    point3DCopy.y = numY.Value;
                    point3DCopy.z = numZ.Value;
                }

                result = UpdateDialogDataResult.DataValidated;
            }
            else
            {
                // If setting Value raises ValueChanged, the flag set above keeps that nested save
                // from writing editors that are not yet loaded back into the copy.
                if (point2DCopy != null)
                {
                    numX.Value = point2DCopy.x;
                    numY.Value = point2DCopy.y;
                }
                else if (point3DCopy != null)
                {
                    numX.Value = point3DCopy.x;
                    numY.Value = point3DCopy.y;
                    numZ.Value = point3DCopy.z;
                }

                // Refreshes Z's enabled state after every load, because the active mode may have
                // changed through the Point2D or Point3D setters.
                UpdateControls();

                result = UpdateDialogDataResult.DialogUpdated;
            }

            updatingDialogData = false;

            return result;
        }

        protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
        {
            base.OnFinishingDialog(sender, e);

            if (e.Result != System.Windows.Forms.DialogResult.OK)
                return;

            if (UpdateDialogData(true) == UpdateDialogDataResult.DataValidated)
            {
                // Both checks are needed: with the parameterless constructor the original is null,
                // and the edited point is then only readable through Point2D or Point3D.
                if (point2D != null && point2DCopy != null)
                    point2D.CopyValuesFrom(point2DCopy);
                
                if (point3D != null && point3DCopy != null)
                    point3D.CopyValuesFrom((IGeo3D)point3DCopy);
            }
            else
            {
                // This runs only when the save returned NoOperation: no point was set, or a save
                // was already in progress.
                e.Cancel = true;
            }
        }

        private void NumericEditor_ValueChanged(object sender, EventArgs e)
        {
            // Each edit is saved into the working copy at once, so the Point2D and Point3D getters
            // reflect the editors while the dialog is open.
            UpdateDialogData(true);
        }

        private void UpdateControls()
        {
            // Z is editable only while a 3D point is being edited.
            numZ.Enabled = false;

            if (point3DCopy != null)
                numZ.Enabled = true;
        }

        private void InitializeComponent()
        {
            ResourceManager resources = new ResourceManager(typeof(EditPointDialog));
            grpCoordinates = new UltraGroupBox();
            lblZ = new Label();
            lblY = new Label();
            numZ = new NumericEditor();
            numY = new NumericEditor();
            numX = new NumericEditor();
            lblX = new Label();
            ((System.ComponentModel.ISupportInitialize)(grpCoordinates)).BeginInit();
            grpCoordinates.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(numZ)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(numY)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(numX)).BeginInit();
            SuspendLayout();
            // 
            // grpCoordinates
            // 
            grpCoordinates.AccessibleDescription = resources.GetString("grpCoordinates.AccessibleDescription");
            grpCoordinates.AccessibleName = resources.GetString("grpCoordinates.AccessibleName");
            grpCoordinates.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("grpCoordinates.Anchor")));
            grpCoordinates.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("grpCoordinates.BackgroundImage")));
            grpCoordinates.Controls.Add(lblZ);
            grpCoordinates.Controls.Add(lblY);
            grpCoordinates.Controls.Add(numZ);
            grpCoordinates.Controls.Add(numY);
            grpCoordinates.Controls.Add(numX);
            grpCoordinates.Controls.Add(lblX);
            grpCoordinates.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("grpCoordinates.Dock")));
            grpCoordinates.Enabled = ((bool)(resources.GetObject("grpCoordinates.Enabled")));
            grpCoordinates.Font = ((System.Drawing.Font)(resources.GetObject("grpCoordinates.Font")));
            grpCoordinates.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("grpCoordinates.ImeMode")));
            grpCoordinates.Location = ((System.Drawing.Point)(resources.GetObject("grpCoordinates.Location")));
            grpCoordinates.Name = "grpCoordinates";
            grpCoordinates.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("grpCoordinates.RightToLeft")));
            grpCoordinates.Size = ((System.Drawing.Size)(resources.GetObject("grpCoordinates.Size")));
            grpCoordinates.SupportThemes = false;
            grpCoordinates.TabIndex = ((int)(resources.GetObject("grpCoordinates.TabIndex")));
            grpCoordinates.Text = resources.GetString("grpCoordinates.Text");
            grpCoordinates.Visible = ((bool)(resources.GetObject("grpCoordinates.Visible")));
            // 
            // lblZ
            // 
            lblZ.AccessibleDescription = resources.GetString("lblZ.AccessibleDescription");
            lblZ.AccessibleName = resources.GetString("lblZ.AccessibleName");
            lblZ.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblZ.Anchor")));
            lblZ.AutoSize = ((bool)(resources.GetObject("lblZ.AutoSize")));
            lblZ.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblZ.Dock")));
            lblZ.Enabled = ((bool)(resources.GetObject("lblZ.Enabled")));
            lblZ.Font = ((System.Drawing.Font)(resources.GetObject("lblZ.Font")));
            lblZ.Image = ((System.Drawing.Image)(resources.GetObject("lblZ.Image")));
            lblZ.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblZ.ImageAlign")));
            lblZ.ImageIndex = ((int)(resources.GetObject("lblZ.ImageIndex")));
            lblZ.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblZ.ImeMode")));
            lblZ.Location = ((System.Drawing.Point)(resources.GetObject("lblZ.Location")));
            lblZ.Name = "lblZ";
            lblZ.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblZ.RightToLeft")));
            lblZ.Size = ((System.Drawing.Size)(resources.GetObject("lblZ.Size")));
            lblZ.TabIndex = ((int)(resources.GetObject("lblZ.TabIndex")));
            lblZ.Text = resources.GetString("lblZ.Text");
            lblZ.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblZ.TextAlign")));
            lblZ.Visible = ((bool)(resources.GetObject("lblZ.Visible")));
            // 
            // lblY
            // 
            lblY.AccessibleDescription = resources.GetString("lblY.AccessibleDescription");
            lblY.AccessibleName = resources.GetString("lblY.AccessibleName");
            lblY.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblY.Anchor")));
            lblY.AutoSize = ((bool)(resources.GetObject("lblY.AutoSize")));
            lblY.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblY.Dock")));
            lblY.Enabled = ((bool)(resources.GetObject("lblY.Enabled")));
            lblY.Font = ((System.Drawing.Font)(resources.GetObject("lblY.Font")));
            lblY.Image = ((System.Drawing.Image)(resources.GetObject("lblY.Image")));
            lblY.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblY.ImageAlign")));
            lblY.ImageIndex = ((int)(resources.GetObject("lblY.ImageIndex")));
            lblY.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblY.ImeMode")));
            lblY.Location = ((System.Drawing.Point)(resources.GetObject("lblY.Location")));
            lblY.Name = "lblY";
            lblY.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblY.RightToLeft")));
            lblY.Size = ((System.Drawing.Size)(resources.GetObject("lblY.Size")));
            lblY.TabIndex = ((int)(resources.GetObject("lblY.TabIndex")));
            lblY.Text = resources.GetString("lblY.Text");
            lblY.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblY.TextAlign")));
            lblY.Visible = ((bool)(resources.GetObject("lblY.Visible")));
            // 
            // numZ
            // 
            numZ.AccessibleDescription = resources.GetString("numZ.AccessibleDescription");
            numZ.AccessibleName = resources.GetString("numZ.AccessibleName");
            numZ.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numZ.Anchor")));
            numZ.AutoScroll = ((bool)(resources.GetObject("numZ.AutoScroll")));
            numZ.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numZ.AutoScrollMargin")));
            numZ.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numZ.AutoScrollMinSize")));
            numZ.BackColor = System.Drawing.Color.Transparent;
            numZ.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numZ.BackgroundImage")));
            numZ.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numZ.Dock")));
            numZ.Enabled = ((bool)(resources.GetObject("numZ.Enabled")));
            numZ.Font = ((System.Drawing.Font)(resources.GetObject("numZ.Font")));
            numZ.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numZ.ImeMode")));
            numZ.Location = ((System.Drawing.Point)(resources.GetObject("numZ.Location")));
            numZ.MaxValue = 1000D;
            numZ.MinValue = -1000D;
            numZ.Name = "numZ";
            numZ.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numZ.RightToLeft")));
            numZ.Size = ((System.Drawing.Size)(resources.GetObject("numZ.Size")));
            numZ.TabIndex = ((int)(resources.GetObject("numZ.TabIndex")));
            numZ.Value = 1D;
            numZ.ValueType = NumericValueType.Length;
            numZ.Visible = ((bool)(resources.GetObject("numZ.Visible")));
            numZ.ValueChanged += new EventHandler(NumericEditor_ValueChanged);
            // 
            // numY
            // 
            numY.AccessibleDescription = resources.GetString("numY.AccessibleDescription");
            numY.AccessibleName = resources.GetString("numY.AccessibleName");
            numY.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numY.Anchor")));
            numY.AutoScroll = ((bool)(resources.GetObject("numY.AutoScroll")));
            numY.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numY.AutoScrollMargin")));
            numY.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numY.AutoScrollMinSize")));
            numY.BackColor = System.Drawing.Color.Transparent;
            numY.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numY.BackgroundImage")));
            numY.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numY.Dock")));
            numY.Enabled = ((bool)(resources.GetObject("numY.Enabled")));
            numY.Font = ((System.Drawing.Font)(resources.GetObject("numY.Font")));
            numY.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numY.ImeMode")));
            numY.Location = ((System.Drawing.Point)(resources.GetObject("numY.Location")));
            numY.MaxValue = 1000D;
            numY.MinValue = -1000D;
            numY.Name = "numY";
            numY.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numY.RightToLeft")));
            numY.Size = ((System.Drawing.Size)(resources.GetObject("numY.Size")));
            numY.TabIndex = ((int)(resources.GetObject("numY.TabIndex")));
            numY.Value = 1D;
            numY.ValueType = NumericValueType.Length;
            numY.Visible = ((bool)(resources.GetObject("numY.Visible")));
            numY.ValueChanged += new EventHandler(NumericEditor_ValueChanged);
            // 
            // numX
            // 
            numX.AccessibleDescription = resources.GetString("numX.AccessibleDescription");
            numX.AccessibleName = resources.GetString("numX.AccessibleName");
            numX.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numX.Anchor")));
            numX.AutoScroll = ((bool)(resources.GetObject("numX.AutoScroll")));
            numX.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numX.AutoScrollMargin")));
            numX.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numX.AutoScrollMinSize")));
            numX.BackColor = System.Drawing.Color.Transparent;
            numX.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numX.BackgroundImage")));
            numX.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numX.Dock")));
            numX.Enabled = ((bool)(resources.GetObject("numX.Enabled")));
            numX.Font = ((System.Drawing.Font)(resources.GetObject("numX.Font")));
            numX.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numX.ImeMode")));
            numX.Location = ((System.Drawing.Point)(resources.GetObject("numX.Location")));
            numX.MaxValue = 1000D;
            numX.MinValue = -1000D;
            numX.Name = "numX";
            numX.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numX.RightToLeft")));
            numX.Size = ((System.Drawing.Size)(resources.GetObject("numX.Size")));
            numX.TabIndex = ((int)(resources.GetObject("numX.TabIndex")));
            numX.Value = 1D;
            numX.ValueType = NumericValueType.Length;
            numX.Visible = ((bool)(resources.GetObject("numX.Visible")));
            numX.ValueChanged += new EventHandler(NumericEditor_ValueChanged);
            // 
            // lblX
            // 
            lblX.AccessibleDescription = resources.GetString("lblX.AccessibleDescription");
            lblX.AccessibleName = resources.GetString("lblX.AccessibleName");
            lblX.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblX.Anchor")));
            lblX.AutoSize = ((bool)(resources.GetObject("lblX.AutoSize")));
            lblX.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblX.Dock")));
            lblX.Enabled = ((bool)(resources.GetObject("lblX.Enabled")));
            lblX.Font = ((System.Drawing.Font)(resources.GetObject("lblX.Font")));
            lblX.Image = ((System.Drawing.Image)(resources.GetObject("lblX.Image")));
            lblX.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblX.ImageAlign")));
            lblX.ImageIndex = ((int)(resources.GetObject("lblX.ImageIndex")));
            lblX.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblX.ImeMode")));
            lblX.Location = ((System.Drawing.Point)(resources.GetObject("lblX.Location")));
            lblX.Name = "lblX";
            lblX.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblX.RightToLeft")));
            lblX.Size = ((System.Drawing.Size)(resources.GetObject("lblX.Size")));
            lblX.TabIndex = ((int)(resources.GetObject("lblX.TabIndex")));
            lblX.Text = resources.GetString("lblX.Text");
            lblX.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblX.TextAlign")));
            lblX.Visible = ((bool)(resources.GetObject("lblX.Visible")));
            // 
            // $this
            // 
            AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            AccessibleName = resources.GetString("$this.AccessibleName");
            AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
            AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
            AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
            AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
            BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
            ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
            Controls.Add(grpCoordinates);
            Enabled = ((bool)(resources.GetObject("$this.Enabled")));
            Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
            Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
            Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
            MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
            MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
            Name = "EditPointDialog";
            RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
            StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
            Text = resources.GetString("$this.Text");
            Controls.SetChildIndex(grpCoordinates, 0);
            ((System.ComponentModel.ISupportInitialize)(grpCoordinates)).EndInit();
            grpCoordinates.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(numZ)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(numY)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(numX)).EndInit();
            ResumeLayout(false);
        }
    }
}
