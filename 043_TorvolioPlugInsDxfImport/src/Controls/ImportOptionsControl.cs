/*
 * Edits an ImportOptions object through two check boxes and a numeric scale editor. The Data
 * setter copies the options into the controls, and each control's change handler writes its value
 * back into that same object and raises DataChanged carrying it. Because CheckBox raises
 * CheckedChanged when Checked changes from code too, assigning Data can itself run the handlers
 * and raise DataChanged. Data must be set before the user edits anything, since the handlers
 * dereference it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.DxfImport.Controls
{
  /// <summary>
  /// This control is used by 'ImportOptionsSelector' as a popup control.
  /// </summary>
  public class ImportOptionsControl : UserControl
  {
    #region Private fields
    // ---------------------------------------------------------

    /// <summary>
    /// Stores the actual import options.
    /// </summary>
    private ImportOptions data;

    /// <summary>
    /// Required by 'IDisposable'.
    /// </summary>
    private System.ComponentModel.IContainer components;
    private GroupBox grpScaling;
    private CheckBox chkScaled;
    private ComboBox cboHeight;
    private GroupBox grpColors;
    private CheckBox chkIgnoreColors;
    private NumericEditor numScale;
    private Label lblScale;
    private CheckBox chkSwapBlackWhite;
    // ---------------------------------------------------------
    #endregion Private fields

    #region Construction/Destruction
    // ---------------------------------------------------------

    /// <summary>
    /// Creates a new instance of the <see cref="ImportOptionsControl"/> class.
    /// </summary>
    public ImportOptionsControl()
    {
      InitializeComponent();
    }
    // ---------------------------------------------------------
    #endregion Construction/Destruction

    #region Auxiliary methods
    // ---------------------------------------------------------

    /// <summary>
    /// Occurs when the user changed the text settings.
    /// </summary>
    [Description( "Occurs when the user changed the text settings." )]
    public event ImportOptionsChangedEventHandler DataChanged;

    /// <summary>
    /// Gets or sets the dialog-data represented by this control.
    /// </summary>
    public ImportOptions Data
    {
      get
      {
        return data;
      }
      set
      {
        data = value;
        // A null value is stored but leaves the controls showing their previous values.
        if ( data != null )
        {
          // If this changes the box, chkIgnoreColors_CheckedChanged runs now and also enables or
          // disables the swap box.
          chkIgnoreColors.Checked = data.IgnoreColors;
          numScale.Value = data.Scaling;
          chkSwapBlackWhite.Checked = data.SwapBlackWhite;
        }
      }
    }

    /// <summary>
    /// Raises the 'DataChanged' event handler.
    /// </summary>
    /// <param name="e">The data to pass to an event handler.</param>
    protected virtual void FireImportOptionsChanged( ImportOptionsChangedEventArgs e )
    {
      // With no subscribers the change is still kept in data, but nobody is told.
      if ( DataChanged != null )
        DataChanged( this, e );
    }
    // ---------------------------------------------------------
    #endregion Auxiliary methods

    #region Implementation of event handling methods
    // ---------------------------------------------------------

    private void chkIgnoreColors_CheckedChanged( object sender, EventArgs e )
    {
      // Requires Data to have been assigned, because the value is written straight into that
      // object.
      data.IgnoreColors = chkIgnoreColors.Checked;
      // Swapping black and white is only offered while colors are kept; ticking Ignore colors
      // greys out the swap box, but its stored value stays in data.
      chkSwapBlackWhite.Enabled = !chkIgnoreColors.Checked;
      // A new args object wraps the same data instance, so listeners read the already updated
      // options.
      FireImportOptionsChanged( new ImportOptionsChangedEventArgs( data ) );
    }

    private void numScale_ValueChanged( object sender, EventArgs e )
    {
      // Any scale the editor accepts is copied into the options and reported at once.
      data.Scaling = numScale.Value;
      FireImportOptionsChanged( new ImportOptionsChangedEventArgs( data ) );
    }

    private void chkSwapBlackWhite_CheckedChanged( object sender, EventArgs e )
    {
      // A disabled box takes no clicks, so while colors are ignored this only runs when Checked is
      // set from code.
      data.SwapBlackWhite = chkSwapBlackWhite.Checked;
      FireImportOptionsChanged( new ImportOptionsChangedEventArgs( data ) );
    }
    // ---------------------------------------------------------
    #endregion Implementation of event handling methods

    #region Component Designer generated code
    // ---------------------------------------------------------

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      // Only the components container is released here; child controls are released by the base
      // call.
      if ( disposing && ( components != null ) )
        components.Dispose();
      base.Dispose( disposing );
    }

    /// <summary>
    /// This method is required for Windows Forms designer support.
    /// Do not change the method contents inside the source code editor.
    /// The Forms designer might need to override this method.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( ImportOptionsControl ) );
      this.grpScaling = new System.Windows.Forms.GroupBox();
      this.numScale = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblScale = new System.Windows.Forms.Label();
      this.chkScaled = new System.Windows.Forms.CheckBox();
      this.cboHeight = new System.Windows.Forms.ComboBox();
      this.grpColors = new System.Windows.Forms.GroupBox();
      this.chkIgnoreColors = new System.Windows.Forms.CheckBox();
      this.chkSwapBlackWhite = new System.Windows.Forms.CheckBox();
      this.grpScaling.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize) (this.numScale)).BeginInit();
      this.grpColors.SuspendLayout();
      this.SuspendLayout();
      // 
      // grpScaling
      // 
      this.grpScaling.Controls.Add(this.numScale);
      this.grpScaling.Controls.Add(this.lblScale);
      resources.ApplyResources(this.grpScaling, "grpScaling");
      this.grpScaling.Name = "grpScaling";
      this.grpScaling.TabStop = false;
      // 
      // numScale
      // 
      this.numScale.BackColor = System.Drawing.Color.Transparent;
      this.numScale.DecimalPlaces = 6;
      resources.ApplyResources(this.numScale, "numScale");
      this.numScale.Name = "numScale";
      this.numScale.Value = 1;
      this.numScale.ValueChanged += new System.EventHandler(this.numScale_ValueChanged);
      // 
      // lblScale
      // 
      resources.ApplyResources(this.lblScale, "lblScale");
      this.lblScale.Name = "lblScale";
      // 
      // chkScaled
      // 
      resources.ApplyResources(this.chkScaled, "chkScaled");
      this.chkScaled.Name = "chkScaled";
      this.chkScaled.UseVisualStyleBackColor = true;
      // 
      // cboHeight
      // 
      this.cboHeight.FormattingEnabled = true;
      resources.ApplyResources(this.cboHeight, "cboHeight");
      this.cboHeight.Name = "cboHeight";
      // 
      // grpColors
      // 
      this.grpColors.Controls.Add(this.chkSwapBlackWhite);
      this.grpColors.Controls.Add(this.chkIgnoreColors);
      resources.ApplyResources(this.grpColors, "grpColors");
      this.grpColors.Name = "grpColors";
      this.grpColors.TabStop = false;
      // 
      // chkIgnoreColors
      // 
      resources.ApplyResources(this.chkIgnoreColors, "chkIgnoreColors");
      this.chkIgnoreColors.Name = "chkIgnoreColors";
      this.chkIgnoreColors.UseVisualStyleBackColor = true;
      this.chkIgnoreColors.CheckedChanged += new System.EventHandler(this.chkIgnoreColors_CheckedChanged);
      // 
      // chkSwapBlackWhite
      // 
      resources.ApplyResources(this.chkSwapBlackWhite, "chkSwapBlackWhite");
      this.chkSwapBlackWhite.Name = "chkSwapBlackWhite";
      this.chkSwapBlackWhite.UseVisualStyleBackColor = true;
      this.chkSwapBlackWhite.CheckedChanged += new System.EventHandler(this.chkSwapBlackWhite_CheckedChanged);
      // 
      // ImportOptionsControl
      // 
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.grpColors);
      this.Controls.Add(this.grpScaling);
      this.Name = "ImportOptionsControl";
      this.grpScaling.ResumeLayout(false);
      this.grpScaling.PerformLayout();
      ((System.ComponentModel.ISupportInitialize) (this.numScale)).EndInit();
      this.grpColors.ResumeLayout(false);
      this.grpColors.PerformLayout();
      this.ResumeLayout(false);
    }
    // ---------------------------------------------------------
    #endregion Component Designer generated code
  }
}
