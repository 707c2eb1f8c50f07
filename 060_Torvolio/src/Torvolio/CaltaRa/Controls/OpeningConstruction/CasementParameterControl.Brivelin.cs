/*
 * Declares the child controls of CasementParameterControl and builds them in InitializeComponent,
 * with text, position and size taken from the resource file. Every check box and numeric editor
 * routes its change event to a handler in the class's other part, and all eight coordinate editors
 * share one handler. Dispose releases the components container when disposing.
 */
namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
    partial class CasementParameterControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Boolean casement options; SetValues moves these into one vertical stack below whichever
        /// editors the casement type uses.
        /// </summary>
        private System.Windows.Forms.CheckBox chkCreateFrame;
        private System.Windows.Forms.CheckBox chkIsDoor;
        private System.Windows.Forms.CheckBox chkMirrored;
        private System.Windows.Forms.CheckBox chkOpensFirst;
        private System.Windows.Forms.CheckBox chkThreeCentered;
        /// <summary>
        /// Captions for the arch-rise editors; SetValues also uses lblArchRiseTop.Left as the left
        /// margin for the coordinate labels.
        /// </summary>
        private System.Windows.Forms.Label lblArchRiseBottom;
        private System.Windows.Forms.Label lblArchRiseTop;
        private System.Windows.Forms.Label lblX1;
        private System.Windows.Forms.Label lblX2;
        private System.Windows.Forms.Label lblX3;
        private System.Windows.Forms.Label lblX4;
        private System.Windows.Forms.Label lblY1;
        private System.Windows.Forms.Label lblY2;
        private System.Windows.Forms.Label lblY3;
        private System.Windows.Forms.Label lblY4;
        /// <summary>
        /// Length editors for the arch rise, with a designer maximum of 10.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numArchRiseBottom;
        private Torvolio.CyGUI.Controls.NumericEditor numArchRiseTop;
        /// <summary>
        /// Translation editors for a polygon casement; X2, X4, Y1 and Y2 are limited to -10..0 in
        /// InitializeComponent, and X1, X3, Y3 and Y4 have a maximum of 10.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numX1;
        private Torvolio.CyGUI.Controls.NumericEditor numX2;
        private Torvolio.CyGUI.Controls.NumericEditor numX3;
        private Torvolio.CyGUI.Controls.NumericEditor numX4;
        private Torvolio.CyGUI.Controls.NumericEditor numY1;
        private Torvolio.CyGUI.Controls.NumericEditor numY2;
        private Torvolio.CyGUI.Controls.NumericEditor numY3;
        private Torvolio.CyGUI.Controls.NumericEditor numY4;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // InitializeComponent in this class does not create components, so the null check
            // keeps Dispose from calling into a missing container.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CasementParameterControl));
            this.chkCreateFrame = new System.Windows.Forms.CheckBox();
            this.lblArchRiseTop = new System.Windows.Forms.Label();
            this.numArchRiseBottom = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numArchRiseTop = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblArchRiseBottom = new System.Windows.Forms.Label();
            this.chkOpensFirst = new System.Windows.Forms.CheckBox();
            this.chkIsDoor = new System.Windows.Forms.CheckBox();
            this.chkThreeCentered = new System.Windows.Forms.CheckBox();
            this.chkMirrored = new System.Windows.Forms.CheckBox();
            this.lblX1 = new System.Windows.Forms.Label();
            this.numX2 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numX1 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblX2 = new System.Windows.Forms.Label();
            this.lblY1 = new System.Windows.Forms.Label();
            this.numY2 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numY1 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblY2 = new System.Windows.Forms.Label();
            this.lblY3 = new System.Windows.Forms.Label();
            this.numY4 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numY3 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblY4 = new System.Windows.Forms.Label();
            this.lblX3 = new System.Windows.Forms.Label();
            this.numX4 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numX3 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblX4 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.numArchRiseBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numArchRiseTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX3)).BeginInit();
            this.SuspendLayout();
            // 
            // chkCreateFrame
            // 
            resources.ApplyResources(this.chkCreateFrame, "chkCreateFrame");
            this.chkCreateFrame.Name = "chkCreateFrame";
            this.chkCreateFrame.UseVisualStyleBackColor = true;
            this.chkCreateFrame.CheckedChanged += new System.EventHandler(this.chkCreateFrame_CheckedChanged);
            // 
            // lblArchRiseTop
            // 
            resources.ApplyResources(this.lblArchRiseTop, "lblArchRiseTop");
            this.lblArchRiseTop.Name = "lblArchRiseTop";
            // 
            // numArchRiseBottom
            // 
            this.numArchRiseBottom.BackColor = System.Drawing.Color.Transparent;
            this.numArchRiseBottom.LabelWidth = 24;
            resources.ApplyResources(this.numArchRiseBottom, "numArchRiseBottom");
            this.numArchRiseBottom.MaxValue = ((double)(10D));
            this.numArchRiseBottom.Name = "numArchRiseBottom";
            this.numArchRiseBottom.Value = ((double)(1D));
            this.numArchRiseBottom.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numArchRiseBottom.ValueChanged += new System.EventHandler(this.numArchRiseBottom_ValueChanged);
            // 
            // numArchRiseTop
            // 
            this.numArchRiseTop.BackColor = System.Drawing.Color.Transparent;
            this.numArchRiseTop.LabelWidth = 24;
            resources.ApplyResources(this.numArchRiseTop, "numArchRiseTop");
            this.numArchRiseTop.MaxValue = ((double)(10D));
            this.numArchRiseTop.Name = "numArchRiseTop";
            this.numArchRiseTop.Value = ((double)(1D));
            this.numArchRiseTop.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numArchRiseTop.ValueChanged += new System.EventHandler(this.numArchRise_ValueChanged);
            // 
            // lblArchRiseBottom
            // 
            resources.ApplyResources(this.lblArchRiseBottom, "lblArchRiseBottom");
            this.lblArchRiseBottom.Name = "lblArchRiseBottom";
            // 
            // chkOpensFirst
            // 
            resources.ApplyResources(this.chkOpensFirst, "chkOpensFirst");
            this.chkOpensFirst.Name = "chkOpensFirst";
            this.chkOpensFirst.UseVisualStyleBackColor = true;
            this.chkOpensFirst.CheckedChanged += new System.EventHandler(this.chkOpensFirst_CheckedChanged);
            // 
            // chkIsDoor
            // 
            resources.ApplyResources(this.chkIsDoor, "chkIsDoor");
            this.chkIsDoor.Name = "chkIsDoor";
            this.chkIsDoor.UseVisualStyleBackColor = true;
            this.chkIsDoor.CheckedChanged += new System.EventHandler(this.chkIsDoor_CheckedChanged);
            // 
            // chkThreeCentered
            // 
            resources.ApplyResources(this.chkThreeCentered, "chkThreeCentered");
            this.chkThreeCentered.Name = "chkThreeCentered";
            this.chkThreeCentered.UseVisualStyleBackColor = true;
            this.chkThreeCentered.CheckedChanged += new System.EventHandler(this.chkThreeCentered_CheckedChanged);
            // 
            // chkMirrored
            // 
            resources.ApplyResources(this.chkMirrored, "chkMirrored");
            this.chkMirrored.Name = "chkMirrored";
            this.chkMirrored.UseVisualStyleBackColor = true;
            this.chkMirrored.CheckedChanged += new System.EventHandler(this.chkMirrored_CheckedChanged);
            // 
            // lblX1
            // 
            resources.ApplyResources(this.lblX1, "lblX1");
            this.lblX1.Name = "lblX1";
            // 
            // numX2
            // 
            this.numX2.BackColor = System.Drawing.Color.Transparent;
            this.numX2.LabelWidth = 24;
            resources.ApplyResources(this.numX2, "numX2");
            this.numX2.MaxValue = ((double)(0D));
            this.numX2.MinValue = ((double)(-10D));
            this.numX2.Name = "numX2";
            this.numX2.Value = ((double)(1D));
            this.numX2.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numX2.ValueChanged += new System.EventHandler(this.numSomething_ValueChanged);
            // 
            // numX1
            // 
            this.numX1.BackColor = System.Drawing.Color.Transparent;
            this.numX1.LabelWidth = 24;
            resources.ApplyResources(this.numX1, "numX1");
            this.numX1.MaxValue = ((double)(10D));
            this.numX1.Name = "numX1";
            this.numX1.Value = ((double)(1D));
            this.numX1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numX1.ValueChanged += new System.EventHandler(this.numSomething_ValueChanged);
            // 
            // lblX2
            // 
            resources.ApplyResources(this.lblX2, "lblX2");
            this.lblX2.Name = "lblX2";
            // 
            // lblY1
            // 
            resources.ApplyResources(this.lblY1, "lblY1");
            this.lblY1.Name = "lblY1";
            // 
            // numY2
            // 
            this.numY2.BackColor = System.Drawing.Color.Transparent;
            this.numY2.LabelWidth = 24;
            resources.ApplyResources(this.numY2, "numY2");
            this.numY2.MaxValue = ((double)(0D));
            this.numY2.MinValue = ((double)(-10D));
            this.numY2.Name = "numY2";
            this.numY2.Value = ((double)(1D));
            this.numY2.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numY2.ValueChanged += new System.EventHandler(this.numSomething_ValueChanged);
            // 
            // numY1
            // 
            this.numY1.BackColor = System.Drawing.Color.Transparent;
            this.numY1.LabelWidth = 24;
            resources.ApplyResources(this.numY1, "numY1");
            this.numY1.MaxValue = ((double)(0D));
            this.numY1.MinValue = ((double)(-10D));
            this.numY1.Name = "numY1";
            this.numY1.Value = ((double)(1D));
            this.numY1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numY1.ValueChanged += new System.EventHandler(this.numSomething_ValueChanged);
            // 
            // lblY2
            // 
            resources.ApplyResources(this.lblY2, "lblY2");
            this.lblY2.Name = "lblY2";
            // 
            // lblY3
            // 
            resources.ApplyResources(this.lblY3, "lblY3");
            this.lblY3.Name = "lblY3";
            // 
            // numY4
            // 
            this.numY4.BackColor = System.Drawing.Color.Transparent;
            this.numY4.LabelWidth = 24;
            resources.ApplyResources(this.numY4, "numY4");
            this.numY4.MaxValue = ((double)(10D));
            this.numY4.Name = "numY4";
            this.numY4.Value = ((double)(1D));
            this.numY4.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numY4.ValueChanged += new System.EventHandler(this.numSomething_ValueChanged);
            // 
            // numY3
            // 
            this.numY3.BackColor = System.Drawing.Color.Transparent;
            this.numY3.LabelWidth = 24;
            resources.ApplyResources(this.numY3, "numY3");
            this.numY3.MaxValue = ((double)(10D));
            this.numY3.Name = "numY3";
            this.numY3.Value = ((double)(1D));
            this.numY3.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numY3.ValueChanged += new System.EventHandler(this.numSomething_ValueChanged);
            // 
            // lblY4
            // 
            resources.ApplyResources(this.lblY4, "lblY4");
            this.lblY4.Name = "lblY4";
            // 
            // lblX3
            // 
            resources.ApplyResources(this.lblX3, "lblX3");
            this.lblX3.Name = "lblX3";
            // 
            // numX4
            // 
            this.numX4.BackColor = System.Drawing.Color.Transparent;
            this.numX4.LabelWidth = 24;
            resources.ApplyResources(this.numX4, "numX4");
            this.numX4.MaxValue = ((double)(0D));
            this.numX4.MinValue = ((double)(-10D));
            this.numX4.Name = "numX4";
            this.numX4.Value = ((double)(1D));
            this.numX4.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numX4.ValueChanged += new System.EventHandler(this.numSomething_ValueChanged);
            // 
            // numX3
            // 
            this.numX3.BackColor = System.Drawing.Color.Transparent;
            this.numX3.LabelWidth = 24;
            resources.ApplyResources(this.numX3, "numX3");
            this.numX3.MaxValue = ((double)(10D));
            this.numX3.Name = "numX3";
            this.numX3.Value = ((double)(1D));
            this.numX3.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numX3.ValueChanged += new System.EventHandler(this.numSomething_ValueChanged);
            // 
            // lblX4
            // 
            resources.ApplyResources(this.lblX4, "lblX4");
            this.lblX4.Name = "lblX4";
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblY3);
            this.Controls.Add(this.numY4);
            this.Controls.Add(this.numY3);
            this.Controls.Add(this.lblY4);
            this.Controls.Add(this.lblX3);
            this.Controls.Add(this.numX4);
            this.Controls.Add(this.numX3);
            this.Controls.Add(this.lblX4);
            this.Controls.Add(this.lblY1);
            this.Controls.Add(this.numY2);
            this.Controls.Add(this.numY1);
            this.Controls.Add(this.lblY2);
            this.Controls.Add(this.lblX1);
            this.Controls.Add(this.numX2);
            this.Controls.Add(this.numX1);
            this.Controls.Add(this.lblX2);
            this.Controls.Add(this.chkMirrored);
            this.Controls.Add(this.chkThreeCentered);
            this.Controls.Add(this.chkIsDoor);
            this.Controls.Add(this.chkOpensFirst);
            this.Controls.Add(this.lblArchRiseTop);
            this.Controls.Add(this.numArchRiseBottom);
            this.Controls.Add(this.numArchRiseTop);
            this.Controls.Add(this.lblArchRiseBottom);
            this.Controls.Add(this.chkCreateFrame);
            this.Name = "CasementParameterControl";
            ((System.ComponentModel.ISupportInitialize)(this.numArchRiseBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numArchRiseTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX3)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
