/*
 * A modal dialog with two up-down fields for a dash segment's length and the gap after it, exposed
 * as float properties. Layout and texts come from the form's resources.
 */
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

using Torvolio.CyGUI.Base;

namespace Torvolio.CyGUI.Drawing
{
    /// <summary>
    /// Dialog for setting length and distance between lines in a pattern
    /// belonging to a line type
    /// </summary>
    /// <seealso cref="LineData"/>
public class SegmentDialog : CyDialog
    {
        #region designer

        private IContainer components = null;
        private NumericUpDown numLength;
        private NumericUpDown numDistance;
        private Label lblSegLength;
        private Label label1;

        /// <summary>
        /// Erstellt das Dialogfeld.
        /// </summary>
        public SegmentDialog()
        {
            // Both fields start at 1 and have a minimum of 1, so a segment or gap can never be
            // entered as zero.
            InitializeComponent();
        }

        /// <summary>
        /// Length of segment
        /// </summary>
        internal float Length
        {
            // Converts the decimal to float, which may round values that have many digits.
            get { return (float)numLength.Value; }
            // NumericUpDown throws ArgumentOutOfRangeException for a value below Minimum, for
            // example 0.
            set { numLength.Value = (decimal)value; }
        }

        /// <summary>
        /// Distance between segments
        /// </summary>
        internal float Distance
        {
            get { return (float)numDistance.Value; }
            set { numDistance.Value = (decimal)value; }
        }

        /// <summary>
        /// Bereinigt alle verwendeten Ressourcen.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only managed components are disposed here; the form's own controls are released by
            // the base Dispose.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SegmentDialog));
            this.numLength = new System.Windows.Forms.NumericUpDown();
            this.numDistance = new System.Windows.Forms.NumericUpDown();
            this.lblSegLength = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.numLength)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistance)).BeginInit();
            this.SuspendLayout();
            // 
            // numLength
            // 
            resources.ApplyResources(this.numLength, "numLength");
            this.numLength.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numLength.Name = "numLength";
            this.numLength.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // numDistance
            // 
            resources.ApplyResources(this.numDistance, "numDistance");
            this.numDistance.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numDistance.Name = "numDistance";
            this.numDistance.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // lblSegLength
            // 
            resources.ApplyResources(this.lblSegLength, "lblSegLength");
            this.lblSegLength.Name = "lblSegLength";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // SegmentDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblSegLength);
            this.Controls.Add(this.numDistance);
            this.Controls.Add(this.numLength);
            this.Name = "SegmentDialog";
            this.Controls.SetChildIndex(this.numLength, 0);
            this.Controls.SetChildIndex(this.numDistance, 0);
            this.Controls.SetChildIndex(this.lblSegLength, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            ((System.ComponentModel.ISupportInitialize)(this.numLength)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistance)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
        #endregion
        #endregion
    }
}
