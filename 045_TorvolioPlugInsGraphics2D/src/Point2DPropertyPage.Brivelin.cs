/*
 * Holds the designer-built controls of the point property page, all laid out from the class's
 * resources. A group box contains a colour selector, a diameter editor limited to 0.001–10000, and
 * the point and cross option buttons. The other partial half moves data in and out of these
 * controls.
 */
namespace Torvolio.PlugIns.Graphics2D
{
  public partial class Point2DPropertyPage : Torvolio.CyGUI.Base.CyUserDialogPage
  {
    private System.Windows.Forms.GroupBox grpLineProps;
    private Torvolio.CyGUI.Controls.ColorSelection.ColorSelector colColor;
    private System.Windows.Forms.Label lblColor;
    private Torvolio.CyGUI.Controls.NumericEditor numDiameter;
    private System.Windows.Forms.Label lblDiameter;
    private System.Windows.Forms.RadioButton optPoint;
    private System.Windows.Forms.RadioButton optCross;
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.Container components = null;

    /// <summary>
    /// Releases the designer container only when disposing explicitly, then lets the base page
    /// finish its own cleanup.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      if( disposing )
      {
        if (components != null) 
        {
          components.Dispose();
        }
      }
      base.Dispose( disposing );
    }

    #region Component Designer generated code
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Point2DPropertyPage));
      this.grpLineProps = new System.Windows.Forms.GroupBox();
      this.colColor = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
      this.lblColor = new System.Windows.Forms.Label();
      this.numDiameter = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblDiameter = new System.Windows.Forms.Label();
      this.optCross = new System.Windows.Forms.RadioButton();
      this.optPoint = new System.Windows.Forms.RadioButton();
      this.grpLineProps.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numDiameter)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
      this.SuspendLayout();
      // 
      // grpLineProps
      // 
      this.grpLineProps.Controls.Add(this.optPoint);
      this.grpLineProps.Controls.Add(this.optCross);
      this.grpLineProps.Controls.Add(this.numDiameter);
      this.grpLineProps.Controls.Add(this.lblDiameter);
      this.grpLineProps.Controls.Add(this.colColor);
      this.grpLineProps.Controls.Add(this.lblColor);
      resources.ApplyResources(this.grpLineProps, "grpLineProps");
      this.grpLineProps.Name = "grpLineProps";
      this.grpLineProps.TabStop = false;
      // 
      // colColor
      // 
      this.colColor.Color = System.Drawing.Color.White;
      resources.ApplyResources(this.colColor, "colColor");
      this.colColor.Name = "colColor";
      // 
      // lblColor
      // 
      resources.ApplyResources(this.lblColor, "lblColor");
      this.lblColor.Name = "lblColor";
      // 
      // numDiameter
      // 
      this.numDiameter.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.numDiameter, "numDiameter");
      this.numDiameter.MaxValue = 10000;
      this.numDiameter.MinValue = 0.001;
      this.numDiameter.Name = "numDiameter";
      this.numDiameter.ValueType = Torvolio.CyGUI.Controls.NumericValueType.PositiveDouble;
      // 
      // lblDiameter
      // 
      resources.ApplyResources(this.lblDiameter, "lblDiameter");
      this.lblDiameter.Name = "lblDiameter";
      // 
      // optCross
      // 
      resources.ApplyResources(this.optCross, "optCross");
      this.optCross.Name = "optCross";
      this.optCross.TabStop = true;
      this.optCross.UseVisualStyleBackColor = true;
      // 
      // optPoint
      // 
      resources.ApplyResources(this.optPoint, "optPoint");
      this.optPoint.Name = "optPoint";
      this.optPoint.TabStop = true;
      this.optPoint.UseVisualStyleBackColor = true;
      // 
      // Point2DPropertyPage
      // 
      this.Controls.Add(this.grpLineProps);
      this.Name = "Point2DPropertyPage";
      resources.ApplyResources(this, "$this");
      this.grpLineProps.ResumeLayout(false);
      this.grpLineProps.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numDiameter)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
      this.ResumeLayout(false);

    }
    #endregion
  }
}
