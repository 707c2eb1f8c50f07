/*
 * A dialog that edits a segment length and the distance after it as doubles, through two
 * NumericEditor fields. Both fields are length-typed, accept at least 0.0001 and start at 0.001.
 * Unlike SegmentDialog, its position, size and German texts are set directly in
 * InitializeComponent and not loaded from resources.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Drawing
{
    /// <summary>
    /// Dialog for editing a SegmentDistance in a LineData
    /// </summary>
    /// <seealso cref="LineData"/>
public class SegmentDistanceDialog : CyDialog
    {
        private IContainer components = null;
        private Label lblSegLength;
        private Label label1;
        private NumericEditor numLength;
        private NumericEditor numDistance;

        #region Konstruktor
        /// <summary>
        /// Erstellt das Dialogfeld.
        /// </summary>
        public SegmentDistanceDialog()
        {
            // The caller sets Length and Distance after construction, or the designer start value
            // of 0.001 stays in place.
            InitializeComponent();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Length
        /// </summary>
        internal double Length
        {
            get
            {
                // Returns the editor's double unchanged, with no rounding or unit conversion in
                // this class.
                return this.numLength.Value;
            }
            set
            {
                // Passes the value straight through; any range handling is left to NumericEditor.
                this.numLength.Value = value;
            }
        }

        /// <summary>
        /// Distance
        /// </summary>
        internal double Distance
        {
            get
            {
                return this.numDistance.Value;
            }
            set
            {
                this.numDistance.Value = value;
            }
        }
        #endregion

        /// <summary>
        /// Bereinigt alle verwendeten Ressourcen.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components stays null unless the designer adds components that need it.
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
            this.lblSegLength = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.numLength = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDistance = new Torvolio.CyGUI.Controls.NumericEditor();
            ((System.ComponentModel.ISupportInitialize)(this.numLength)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistance)).BeginInit();
            this.SuspendLayout();
            // 
            // lblSegLength
            // 
            this.lblSegLength.AutoSize = true;
            this.lblSegLength.Location = new System.Drawing.Point(13, 39);
            this.lblSegLength.Name = "lblSegLength";
            this.lblSegLength.Size = new System.Drawing.Size(75, 13);
            this.lblSegLength.TabIndex = 2;
            this.lblSegLength.Text = "Segmentlänge";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 63);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(46, 13);
            this.label1.TabIndex = 3;
            this.label1.Text = "Abstand";
            // 
            // numLength
            // 
            this.numLength.BackColor = System.Drawing.Color.Transparent;
            this.numLength.Location = new System.Drawing.Point(137, 35);
            this.numLength.MinValue = 0.0001;
            this.numLength.Name = "numLength";
            this.numLength.Size = new System.Drawing.Size(133, 21);
            this.numLength.TabIndex = 4;
            this.numLength.Value = 0.001;
            this.numLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numDistance
            // 
            this.numDistance.BackColor = System.Drawing.Color.Transparent;
            this.numDistance.Location = new System.Drawing.Point(137, 60);
            this.numDistance.MinValue = 0.0001;
            this.numDistance.Name = "numDistance";
            this.numDistance.Size = new System.Drawing.Size(133, 21);
            this.numDistance.TabIndex = 5;
            this.numDistance.Value = 0.001;
            this.numDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // SegmentDistanceDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(337, 103);
            this.Controls.Add(this.numDistance);
            this.Controls.Add(this.numLength);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblSegLength);
            this.Name = "SegmentDistanceDialog";
            this.Text = "Neues Segment erstellen";
            this.Controls.SetChildIndex(this.lblSegLength, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.numLength, 0);
            this.Controls.SetChildIndex(this.numDistance, 0);
            ((System.ComponentModel.ISupportInitialize)(this.numLength)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistance)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
