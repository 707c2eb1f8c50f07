/*
 * Modal dialog with one angle editor and an OK button; RotateGrid sets Angle to the measured
 * rotation and reads it back after OK.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;

namespace GridTools
{
    internal class GridRotationDialog : Form
    {
        private IContainer components;
        private NumericEditor numAngle;
        private Label lbAngle;
        private Button btOK;

        public GridRotationDialog() =>
            InitializeComponent();

        /// <summary>
        /// Reads and writes the editor directly; the editor accepts -10000 to 10000 with three
        /// decimals.
        /// </summary>
        internal double Angle
        {
            get => numAngle.Value;
            set => numAngle.Value = value;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(GridRotationDialog));
            numAngle = new NumericEditor();
            lbAngle = new Label();
            btOK = new Button();
            ((ISupportInitialize)numAngle).BeginInit();
            SuspendLayout();

            numAngle.BackColor = Color.Transparent;
            numAngle.DecimalPlaces = 3;
            numAngle.LabelWidth = 24;
            resources.ApplyResources(numAngle, "numAngle");
            numAngle.MaxValue = 10000.0;
            numAngle.MinValue = -10000.0;
            numAngle.Name = "numAngle";
            numAngle.ValueType = NumericValueType.Angle;

            resources.ApplyResources(lbAngle, "lbAngle");
            lbAngle.Name = "lbAngle";

            btOK.DialogResult = DialogResult.OK;
            resources.ApplyResources(btOK, "btOK");
            btOK.Name = "btOK";
            btOK.UseVisualStyleBackColor = true;

            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(btOK);
            Controls.Add(lbAngle);
            Controls.Add(numAngle);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "GridRotationDlg";
            ShowIcon = false;

            ((ISupportInitialize)numAngle).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
