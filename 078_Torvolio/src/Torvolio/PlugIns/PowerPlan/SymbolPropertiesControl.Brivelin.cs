/*
 * Declares the child controls of the symbol properties user control, builds and lays them out in
 * InitializeComponent, and disposes them. A group box holds the height and length editors, a line
 * colour selector, a symbol file selector and a 48x36 preview, and a panel holds the 3D length and
 * width editors, a distort checkbox and an object file selector. Each numeric editor starts at 0.3
 * in millimetres, with a maximum of 10000 and two decimals.
 */
#pragma warning disable CS1591
namespace Torvolio.PlugIns.PowerPlan
{
  partial class SymbolPropertiesControl
  {
    /// <summary>
    /// Disposed in Dispose only when it is non-null.
    /// </summary>
    private System.ComponentModel.IContainer components = null;
    private System.Windows.Forms.GroupBox groupSymbols;
    private System.Windows.Forms.Panel panel1;
    private System.Windows.Forms.Label lblLength3D;
    private System.Windows.Forms.Label lblObjectFile;
    private System.Windows.Forms.Label lblWidth3D;
    private Torvolio.CyGUI.Controls.NumericEditor numLength3D;
    private Torvolio.CyGUI.Controls.CatalogFileSelector catalogObject;
    private Torvolio.CyGUI.Controls.NumericEditor numWidth3D;
    private System.Windows.Forms.Label lblHeight;
    private System.Windows.Forms.CheckBox chk3DObjects;
    private System.Windows.Forms.Label lblSymbolFile;
    private Torvolio.CyGUI.Controls.NumericEditor numSymbolHeight;
    private System.Windows.Forms.Label label5;
    private Torvolio.CyGUI.Controls.CatalogFileSelector catalogSymbol;
    private Torvolio.CyGUI.Controls.ColorSelection.ColorSelector clrLineColor;
    private Torvolio.CyGUI.Controls.NumericEditor numSymbolWidth;
    private System.Windows.Forms.Label lblSymbolLength;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
      // The components container is released only on explicit disposal, not when disposing is
      // false.
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      // Runs on both paths so the base control also releases its own resources.
      base.Dispose(disposing);
    }

    #region Component Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
            this.groupSymbols = new System.Windows.Forms.GroupBox();
            this.view2DControl = new Torvolio.CyCore.V2D.View2DControl();
            this.label1 = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.chkDistorted = new System.Windows.Forms.CheckBox();
            this.lblLength3D = new System.Windows.Forms.Label();
            this.lblObjectFile = new System.Windows.Forms.Label();
            this.lblWidth3D = new System.Windows.Forms.Label();
            this.numLength3D = new Torvolio.CyGUI.Controls.NumericEditor();
            this.catalogObject = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.numWidth3D = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.chk3DObjects = new System.Windows.Forms.CheckBox();
            this.lblSymbolFile = new System.Windows.Forms.Label();
            this.numSymbolHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label5 = new System.Windows.Forms.Label();
            this.catalogSymbol = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.clrLineColor = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
            this.numSymbolWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSymbolLength = new System.Windows.Forms.Label();
            this.groupSymbols.SuspendLayout();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLength3D)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth3D)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSymbolHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSymbolWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.view2DControl)).BeginInit();
            this.SuspendLayout();
            // 
            // groupSymbols
            // 
            this.groupSymbols.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupSymbols.Controls.Add(this.label1);
            this.groupSymbols.Controls.Add(this.view2DControl);
            this.groupSymbols.Controls.Add(this.panel1);
            this.groupSymbols.Controls.Add(this.lblHeight);
            this.groupSymbols.Controls.Add(this.chk3DObjects);
            this.groupSymbols.Controls.Add(this.lblSymbolFile);
            this.groupSymbols.Controls.Add(this.numSymbolHeight);
            this.groupSymbols.Controls.Add(this.label5);
            this.groupSymbols.Controls.Add(this.catalogSymbol);
            this.groupSymbols.Controls.Add(this.clrLineColor);
            this.groupSymbols.Controls.Add(this.numSymbolWidth);
            this.groupSymbols.Controls.Add(this.lblSymbolLength);
            this.groupSymbols.ImeMode = System.Windows.Forms.ImeMode.On;
            this.groupSymbols.Location = new System.Drawing.Point(3, 3);
            this.groupSymbols.Name = "groupSymbols";
            this.groupSymbols.Size = new System.Drawing.Size(370, 276);
            this.groupSymbols.TabIndex = 7;
            this.groupSymbols.TabStop = false;
            this.groupSymbols.Text = "Elektrosymbole";
            // 
            // view2DControl
            // 
            this.view2DControl.AllowZoom = false;
            this.view2DControl.BackColor = System.Drawing.Color.White;
            this.view2DControl.DisablePainting = false;
            this.view2DControl.DrawGraphics = false;
            this.view2DControl.HideLineWidth = false;
            this.view2DControl.Location = new System.Drawing.Point(148, 111);
            this.view2DControl.Name = "view2DControl";
            this.view2DControl.Size = new System.Drawing.Size(48, 36);
            this.view2DControl.TabIndex = 28;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(9, 111);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(64, 13);
            this.label1.TabIndex = 29;
            this.label1.Text = "Vorschau";
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.panel1.Controls.Add(this.chkDistorted);
            this.panel1.Controls.Add(this.lblLength3D);
            this.panel1.Controls.Add(this.lblObjectFile);
            this.panel1.Controls.Add(this.lblWidth3D);
            this.panel1.Controls.Add(this.numLength3D);
            this.panel1.Controls.Add(this.catalogObject);
            this.panel1.Controls.Add(this.numWidth3D);
            this.panel1.Location = new System.Drawing.Point(27, 168);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(337, 101);
            this.panel1.TabIndex = 27;
            // 
            // chkDistorted
            // 
            this.chkDistorted.AutoSize = true;
            this.chkDistorted.Location = new System.Drawing.Point(121, 43);
            this.chkDistorted.Name = "chkDistorted";
            this.chkDistorted.Size = new System.Drawing.Size(106, 17);
            this.chkDistorted.TabIndex = 28;
            this.chkDistorted.Text = "verzerrt skalieren";
            this.chkDistorted.UseVisualStyleBackColor = true;
            // 
            // lblLength3D
            // 
            this.lblLength3D.AutoSize = true;
            this.lblLength3D.Location = new System.Drawing.Point(6, 9);
            this.lblLength3D.Name = "lblLength3D";
            this.lblLength3D.Size = new System.Drawing.Size(37, 13);
            this.lblLength3D.TabIndex = 20;
            this.lblLength3D.Text = "Länge";
            // 
            // lblObjectFile
            // 
            this.lblObjectFile.AutoSize = true;
            this.lblObjectFile.Location = new System.Drawing.Point(6, 71);
            this.lblObjectFile.Name = "lblObjectFile";
            this.lblObjectFile.Size = new System.Drawing.Size(61, 13);
            this.lblObjectFile.TabIndex = 26;
            this.lblObjectFile.Text = "Objektdatei";
            // 
            // lblWidth3D
            // 
            this.lblWidth3D.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText;
            this.lblWidth3D.AutoSize = true;
            this.lblWidth3D.Location = new System.Drawing.Point(6, 30);
            this.lblWidth3D.Name = "lblWidth3D";
            this.lblWidth3D.Size = new System.Drawing.Size(34, 13);
            this.lblWidth3D.TabIndex = 22;
            this.lblWidth3D.Text = "Breite";
            // 
            // numLength3D
            // 
            this.numLength3D.BackColor = System.Drawing.Color.Transparent;
            this.numLength3D.DecimalPlaces = 2;
            this.numLength3D.Location = new System.Drawing.Point(249, 4);
            this.numLength3D.MaxValue = 10000D;
            this.numLength3D.Name = "numLength3D";
            this.numLength3D.Size = new System.Drawing.Size(85, 21);
            this.numLength3D.TabIndex = 19;
            this.numLength3D.Value = 0.3;
            this.numLength3D.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MillimeterValue;
            // 
            // catalogObject
            // 
            this.catalogObject.DisplayFilter = null;
            this.catalogObject.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.catalogObject.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.catalogObject.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.catalogObject.Location = new System.Drawing.Point(121, 65);
            this.catalogObject.Name = "catalogObject";
            this.catalogObject.Size = new System.Drawing.Size(209, 24);
            this.catalogObject.SplitButton = false;
            this.catalogObject.TabIndex = 24;
            this.catalogObject.Text = "catalogFileSelector2";
            this.catalogObject.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.catalogObject.UseVisualStyleBackColor = true;
            // 
            // numWidth3D
            // 
            this.numWidth3D.BackColor = System.Drawing.Color.Transparent;
            this.numWidth3D.DecimalPlaces = 2;
            this.numWidth3D.Location = new System.Drawing.Point(249, 25);
            this.numWidth3D.MaxValue = 10000D;
            this.numWidth3D.Name = "numWidth3D";
            this.numWidth3D.Size = new System.Drawing.Size(85, 21);
            this.numWidth3D.TabIndex = 21;
            this.numWidth3D.Value = 0.3;
            this.numWidth3D.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MillimeterValue;
            // 
            // lblHeight
            // 
            this.lblHeight.AutoSize = true;
            this.lblHeight.Location = new System.Drawing.Point(9, 16);
            this.lblHeight.Name = "lblHeight";
            this.lblHeight.Size = new System.Drawing.Size(33, 13);
            this.lblHeight.TabIndex = 16;
            this.lblHeight.Text = "Höhe";
            // 
            // chk3DObjects
            // 
            this.chk3DObjects.AutoSize = true;
            this.chk3DObjects.Location = new System.Drawing.Point(9, 149);
            this.chk3DObjects.Name = "chk3DObjects";
            this.chk3DObjects.Size = new System.Drawing.Size(90, 17);
            this.chk3DObjects.TabIndex = 14;
            this.chk3DObjects.Text = "mit 3D Objekt";
            this.chk3DObjects.UseVisualStyleBackColor = true;
            // 
            // lblSymbolFile
            // 
            this.lblSymbolFile.AutoSize = true;
            this.lblSymbolFile.Location = new System.Drawing.Point(9, 85);
            this.lblSymbolFile.Name = "lblSymbolFile";
            this.lblSymbolFile.Size = new System.Drawing.Size(64, 13);
            this.lblSymbolFile.TabIndex = 25;
            this.lblSymbolFile.Text = "Symboldatei";
            // 
            // numSymbolHeight
            // 
            this.numSymbolHeight.BackColor = System.Drawing.Color.Transparent;
            this.numSymbolHeight.DecimalPlaces = 2;
            this.numSymbolHeight.Location = new System.Drawing.Point(272, 11);
            this.numSymbolHeight.MaxValue = 10000D;
            this.numSymbolHeight.Name = "numSymbolHeight";
            this.numSymbolHeight.Size = new System.Drawing.Size(85, 21);
            this.numSymbolHeight.TabIndex = 15;
            this.numSymbolHeight.Value = 0.3;
            this.numSymbolHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MillimeterValue;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(9, 61);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(59, 13);
            this.label5.TabIndex = 13;
            this.label5.Text = "Linienfarbe";
            // 
            // catalogSymbol
            // 
            this.catalogSymbol.DisplayFilter = null;
            this.catalogSymbol.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.catalogSymbol.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.catalogSymbol.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.catalogSymbol.Location = new System.Drawing.Point(148, 81);
            this.catalogSymbol.Name = "catalogSymbol";
            this.catalogSymbol.Size = new System.Drawing.Size(175, 24);
            this.catalogSymbol.SplitButton = false;
            this.catalogSymbol.TabIndex = 23;
            this.catalogSymbol.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.catalogSymbol.UseVisualStyleBackColor = true;
            // 
            // clrLineColor
            // 
            this.clrLineColor.Color = System.Drawing.Color.White;
            this.clrLineColor.Location = new System.Drawing.Point(148, 57);
            this.clrLineColor.Name = "clrLineColor";
            this.clrLineColor.Size = new System.Drawing.Size(166, 24);
            this.clrLineColor.TabIndex = 12;
            // 
            // numSymbolWidth
            // 
            this.numSymbolWidth.BackColor = System.Drawing.Color.Transparent;
            this.numSymbolWidth.DecimalPlaces = 2;
            this.numSymbolWidth.Location = new System.Drawing.Point(272, 32);
            this.numSymbolWidth.MaxValue = 10000D;
            this.numSymbolWidth.Name = "numSymbolWidth";
            this.numSymbolWidth.Size = new System.Drawing.Size(85, 21);
            this.numSymbolWidth.TabIndex = 17;
            this.numSymbolWidth.Value = 0.3;
            this.numSymbolWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MillimeterValue;
            // 
            // lblSymbolLength
            // 
            this.lblSymbolLength.AutoSize = true;
            this.lblSymbolLength.Location = new System.Drawing.Point(9, 37);
            this.lblSymbolLength.Name = "lblSymbolLength";
            this.lblSymbolLength.Size = new System.Drawing.Size(37, 13);
            this.lblSymbolLength.TabIndex = 18;
            this.lblSymbolLength.Text = "Länge";
            // 
            // SymbolPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupSymbols);
            this.Name = "SymbolPropertiesControl";
            this.Size = new System.Drawing.Size(383, 282);
            this.groupSymbols.ResumeLayout(false);
            this.groupSymbols.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLength3D)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth3D)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSymbolHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSymbolWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.view2DControl)).EndInit();
            this.ResumeLayout(false);

    }

    private System.Windows.Forms.CheckBox chkDistorted;
    private System.Windows.Forms.Label label1;
    /// <summary>
    /// Preview with zoom off, placed beside the symbol file selector.
    /// </summary>
    private Torvolio.CyCore.V2D.View2DControl view2DControl;
    #endregion

  }
}
