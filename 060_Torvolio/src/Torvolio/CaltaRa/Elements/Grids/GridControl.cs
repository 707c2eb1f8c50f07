/*
 * A Windows Forms control that edits a BaseGridProperties instance: row height and distance,
 * column width and distance, the fixed or evenly distributed column choice, and horizontal
 * alignment. UpdateDialog(true) loads the controls from Props. UpdateDialog(false) writes the
 * control values back and raises GridDataChanged. Every editor and option set's ValueChanged goes
 * through UpdateDialogHandler into the write-back path. The parameterless constructor leaves Props
 * null, so UpdateDialog does nothing until Props is assigned.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Grids;

using Torvolio.CyVisu.Public;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

using Torvolio.PrilaZo;

using Torvolio.CaltaRa.Elements;

namespace Torvolio.CaltaRa.Elements.Grids
{
  public class GridControl : System.Windows.Forms.UserControl
  {
    #region FIELDS...

    private BaseGridProperties _props;
		
    /// <summary>
    /// Set while UpdateDialog runs. Loading values into the editors raises ValueChanged, and that
    /// re-enters UpdateDialog, which returns at once instead of writing half-loaded values back
    /// into Props.
    /// </summary>
    private bool _ignoreChanges = false;

    /// <summary>
    /// Event which is fired when the grid data changes
    /// </summary>
    public EventHandler GridDataChanged;
		
    #endregion

    #region CONSTRUCTION/DESTRUCTION...

    /// <summary>
    /// Konstruktor...
    /// </summary>
    public GridControl()
    {
      //
      // Erforderlich für die Unterstützung des Windows Form-Designers
      //
      InitializeComponent();
    }

    /// <summary>
    /// Konstruktor...
    /// </summary>
    public GridControl(BaseGridProperties props)
    {
      _props = props; 

      //
      // Erforderlich für die Unterstützung des Windows Form-Designers
      //
      InitializeComponent();
	  // Runs after InitializeComponent because the editors exist only from then on. Its
	  // ValueChanged events are swallowed by the _ignoreChanges guard.
	  UpdateDialog( true );
    }

    #endregion


    #region Public Interface

    public BaseGridProperties Props
    {
      get
      {
        return _props;
      }

      // Assigning does not refresh the controls; call UpdateDialog(true) afterwards to show the
      // new values.
      set
      {
        _props= value;
      }
    }


    public void UpdateDialog( bool updateDialog )
    {
      if( _ignoreChanges )
        return;

      _ignoreChanges = true;

      // The finally clears the guard on every exit, including the early return when Props is null
      // and any exception from the property accessors.
      try
      {
        if( null == Props ) 
          return;

        if( updateDialog ) 
        {
          numDistanceX.Value			= Props.ElementDistanceX[ 1 ];
          numDistanceY.Value			= Props.ElementDistanceY[ 1 ];

          numElementWidth.Value		= Props.ElementWidth;
          numElementHeight.Value  = Props.ElementHeight;

          // Index 1 is the second optFixedHeight item, which maps to AverageGridY true; index 0
          // maps to false.
          optFixedHeight.CheckedIndex = Props.AverageGridY ? 1 : 0;
          // The enum value is used directly as the option index, so the GridAlignment values must
          // match the order of the three optAlignmentX items: 0, 1, 2.
          optAlignmentX.CheckedIndex	= (int) Props.AlignmentX;

        }
        else 
        {
          // Only index 1 of the distance arrays is written back, matching the load path.
          Props.ElementDistanceX[ 1 ] = numDistanceX.Value;
          Props.ElementDistanceY[ 1 ] = numDistanceY.Value;
          Props.ElementWidth = numElementWidth.Value;
          Props.ElementHeight = numElementHeight.Value;

          Props.AverageGridY = ( 1 == optFixedHeight.CheckedIndex );
          Props.AlignmentX = (GridAlignment) optAlignmentX.CheckedIndex;

          // Raised only on the write-back path, with null event args, so loading the dialog never
          // notifies listeners.
          if( null != GridDataChanged )
            GridDataChanged( this, null );
        }

      }
      finally
      {
        _ignoreChanges = false;
      }
    }


    /// <summary>
    /// Shared ValueChanged handler of the editors, optAlignmentX and optFixedHeight.
    /// </summary>
    void UpdateDialogHandler( object sender, EventArgs e )
    {
      UpdateDialog( false );
    }

    #endregion

    #region Vom Komponenten-Designer generierter Code...
		
    /// <summary> 
    /// Die erforderliche Designervariable.
    /// </summary>
    private System.ComponentModel.IContainer components;
		
    /// <summary> 
    /// Verwendete Ressourcen bereinigen.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      if(disposing && components != null)
      {
        components.Dispose();
      }
      base.Dispose( disposing );
    }

    private UltraOptionSet optAlignmentX;
    private Label lblElementHeight;
    private NumericEditor numElementHeight;
    private Label label1;
    private Label lblElementWidth;
    private NumericEditor numElementWidth;
    private Label lblDistanceX;
    private NumericEditor numDistanceY;
    private NumericEditor numDistanceX;
    private System.Windows.Forms.GroupBox grpRowSettings;
    private System.Windows.Forms.GroupBox grpColumnSettings;
    private UltraOptionSet optFixedHeight;

    /// <summary> 
    /// Erforderliche Methode für die Designerunterstützung.
    /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
    /// </summary>
    private void InitializeComponent()
    {
      Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem5 = new Infragistics.Win.ValueListItem();
      this.optAlignmentX = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.lblElementHeight = new System.Windows.Forms.Label();
      this.numElementHeight = new Torvolio.CyGUI.Controls.NumericEditor();
      this.label1 = new System.Windows.Forms.Label();
      this.lblElementWidth = new System.Windows.Forms.Label();
      this.numElementWidth = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblDistanceX = new System.Windows.Forms.Label();
      this.numDistanceY = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numDistanceX = new Torvolio.CyGUI.Controls.NumericEditor();
      this.grpRowSettings = new System.Windows.Forms.GroupBox();
      this.grpColumnSettings = new System.Windows.Forms.GroupBox();
      this.optFixedHeight = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      ((System.ComponentModel.ISupportInitialize)(this.optAlignmentX)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numElementHeight)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numElementWidth)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numDistanceY)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numDistanceX)).BeginInit();
      this.grpRowSettings.SuspendLayout();
      this.grpColumnSettings.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.optFixedHeight)).BeginInit();
      this.SuspendLayout();
      // 
      // optAlignmentX
      // 
      this.optAlignmentX.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      valueListItem1.DataValue = "Default Item";
      valueListItem1.DisplayText = "mittig";
      valueListItem2.DataValue = "ValueListItem1";
      valueListItem2.DisplayText = "links";
      valueListItem3.DataValue = "ValueListItem2";
      valueListItem3.DisplayText = "rechts";
      this.optAlignmentX.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2,
            valueListItem3});
      this.optAlignmentX.Location = new System.Drawing.Point(32, 107);
      this.optAlignmentX.Name = "optAlignmentX";
      this.optAlignmentX.Size = new System.Drawing.Size(116, 47);
      this.optAlignmentX.TabIndex = 14;
      this.optAlignmentX.ValueChanged += new System.EventHandler(this.UpdateDialogHandler);
      // 
      // lblElementHeight
      // 
      this.lblElementHeight.AutoSize = true;
      this.lblElementHeight.ImeMode = System.Windows.Forms.ImeMode.NoControl;
      this.lblElementHeight.Location = new System.Drawing.Point(15, 26);
      this.lblElementHeight.Name = "lblElementHeight";
      this.lblElementHeight.Size = new System.Drawing.Size(65, 13);
      this.lblElementHeight.TabIndex = 7;
      this.lblElementHeight.Text = "Reihenhöhe";
      // 
      // numElementHeight
      // 
      this.numElementHeight.BackColor = System.Drawing.Color.Transparent;
      this.numElementHeight.LabelWidth = 24;
      this.numElementHeight.Location = new System.Drawing.Point(90, 23);
      this.numElementHeight.Name = "numElementHeight";
      this.numElementHeight.Size = new System.Drawing.Size(92, 21);
      this.numElementHeight.TabIndex = 8;
      this.numElementHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MeasurementInDefaultUnit;
      this.numElementHeight.ValueChanged += new System.EventHandler(this.UpdateDialogHandler);
      // 
      // label1
      // 
      this.label1.AutoSize = true;
      this.label1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
      this.label1.Location = new System.Drawing.Point(13, 50);
      this.label1.Name = "label1";
      this.label1.Size = new System.Drawing.Size(49, 13);
      this.label1.TabIndex = 6;
      this.label1.Text = "Abstand ";
      // 
      // lblElementWidth
      // 
      this.lblElementWidth.AutoSize = true;
      this.lblElementWidth.ImeMode = System.Windows.Forms.ImeMode.NoControl;
      this.lblElementWidth.Location = new System.Drawing.Point(13, 27);
      this.lblElementWidth.Name = "lblElementWidth";
      this.lblElementWidth.Size = new System.Drawing.Size(71, 13);
      this.lblElementWidth.TabIndex = 4;
      this.lblElementWidth.Text = "Elementbreite";
      // 
      // numElementWidth
      // 
      this.numElementWidth.BackColor = System.Drawing.Color.Transparent;
      this.numElementWidth.LabelWidth = 24;
      this.numElementWidth.Location = new System.Drawing.Point(90, 24);
      this.numElementWidth.Name = "numElementWidth";
      this.numElementWidth.Size = new System.Drawing.Size(92, 21);
      this.numElementWidth.TabIndex = 5;
      this.numElementWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MeasurementInDefaultUnit;
      this.numElementWidth.ValueChanged += new System.EventHandler(this.UpdateDialogHandler);
      // 
      // lblDistanceX
      // 
      this.lblDistanceX.AutoSize = true;
      this.lblDistanceX.ImeMode = System.Windows.Forms.ImeMode.NoControl;
      this.lblDistanceX.Location = new System.Drawing.Point(15, 50);
      this.lblDistanceX.Name = "lblDistanceX";
      this.lblDistanceX.Size = new System.Drawing.Size(46, 13);
      this.lblDistanceX.TabIndex = 0;
      this.lblDistanceX.Text = "Abstand";
      // 
      // numDistanceY
      // 
      this.numDistanceY.BackColor = System.Drawing.Color.Transparent;
      this.numDistanceY.LabelWidth = 24;
      this.numDistanceY.Location = new System.Drawing.Point(90, 47);
      this.numDistanceY.MaxValue = 1000D;
      this.numDistanceY.Name = "numDistanceY";
      this.numDistanceY.Size = new System.Drawing.Size(92, 21);
      this.numDistanceY.TabIndex = 3;
      this.numDistanceY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MeasurementInDefaultUnit;
      this.numDistanceY.ValueChanged += new System.EventHandler(this.UpdateDialogHandler);
      // 
      // numDistanceX
      // 
      this.numDistanceX.BackColor = System.Drawing.Color.Transparent;
      this.numDistanceX.LabelWidth = 24;
      this.numDistanceX.Location = new System.Drawing.Point(90, 47);
      this.numDistanceX.MaxValue = 1000D;
      this.numDistanceX.Name = "numDistanceX";
      this.numDistanceX.Size = new System.Drawing.Size(92, 21);
      this.numDistanceX.TabIndex = 1;
      this.numDistanceX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MeasurementInDefaultUnit;
      this.numDistanceX.ValueChanged += new System.EventHandler(this.UpdateDialogHandler);
      // 
      // grpRowSettings
      // 
      this.grpRowSettings.Controls.Add(this.lblElementHeight);
      this.grpRowSettings.Controls.Add(this.numElementHeight);
      this.grpRowSettings.Controls.Add(this.lblDistanceX);
      this.grpRowSettings.Controls.Add(this.numDistanceX);
      this.grpRowSettings.Location = new System.Drawing.Point(3, 3);
      this.grpRowSettings.Name = "grpRowSettings";
      this.grpRowSettings.Size = new System.Drawing.Size(201, 158);
      this.grpRowSettings.TabIndex = 19;
      this.grpRowSettings.TabStop = false;
      this.grpRowSettings.Text = "Reiheneinstellungen";
      // 
      // grpColumnSettings
      // 
      this.grpColumnSettings.Controls.Add(this.optFixedHeight);
      this.grpColumnSettings.Controls.Add(this.lblElementWidth);
      this.grpColumnSettings.Controls.Add(this.numElementWidth);
      this.grpColumnSettings.Controls.Add(this.optAlignmentX);
      this.grpColumnSettings.Controls.Add(this.label1);
      this.grpColumnSettings.Controls.Add(this.numDistanceY);
      this.grpColumnSettings.Location = new System.Drawing.Point(206, 3);
      this.grpColumnSettings.Name = "grpColumnSettings";
      this.grpColumnSettings.Size = new System.Drawing.Size(201, 158);
      this.grpColumnSettings.TabIndex = 20;
      this.grpColumnSettings.TabStop = false;
      this.grpColumnSettings.Text = "Spalteneinstellungen";
      // 
      // optFixedHeight
      // 
      this.optFixedHeight.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      valueListItem4.DataValue = "ValueListItem1";
      valueListItem4.DisplayText = "feste Spaltenbreite";
      valueListItem5.DataValue = "Default Item";
      valueListItem5.DisplayText = "gleichmäßig verteilen";
      this.optFixedHeight.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem4,
            valueListItem5});
      this.optFixedHeight.Location = new System.Drawing.Point(16, 74);
      this.optFixedHeight.Name = "optFixedHeight";
      this.optFixedHeight.Size = new System.Drawing.Size(143, 28);
      this.optFixedHeight.TabIndex = 15;
      this.optFixedHeight.ValueChanged += new System.EventHandler(this.UpdateDialogHandler);
      // 
      // GridControl
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.grpColumnSettings);
      this.Controls.Add(this.grpRowSettings);
      this.Name = "GridControl";
      this.Size = new System.Drawing.Size(413, 164);
      ((System.ComponentModel.ISupportInitialize)(this.optAlignmentX)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numElementHeight)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numElementWidth)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numDistanceY)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numDistanceX)).EndInit();
      this.grpRowSettings.ResumeLayout(false);
      this.grpRowSettings.PerformLayout();
      this.grpColumnSettings.ResumeLayout(false);
      this.grpColumnSettings.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.optFixedHeight)).EndInit();
      this.ResumeLayout(false);
    }
		
    #endregion
  }
}
