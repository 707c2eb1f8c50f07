/*
 * Dialog that asks whether an opening opens in 3D and at what angle. Callers seed it with
 * TakeParams and read OpenIn3D and Angle back afterwards.
 */
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
namespace Torvolio.CaltaRa.Elements.Openings
{
  internal class OpenIn3DDialog : CyDialog
  {
    private System.Windows.Forms.Label lblOpeningAngle;
    private NumericEditor numOpeningAngle;
    private System.Windows.Forms.CheckBox chkOpenIn3D;
    private System.Windows.Forms.GroupBox grpSettings;

    /// <summary>
    /// Both getters read the controls directly, so they return whatever the user last entered.
    /// </summary>
    internal bool OpenIn3D
    {
      get
      {
        return chkOpenIn3D.Checked;
      }
    }

    internal double Angle
    {
      get
      {
        return numOpeningAngle.Value;
      }
    }

    /// <summary>
    /// For initializing the dialog.
    /// </summary>
    /// <param name="open">True for 3Dopening, false for no 3Dopening.</param>
    /// <param name="ang">Opening angle.</param>
    internal void TakeParams(
      bool open,
      double ang)
    {
      chkOpenIn3D.Checked = open;
      numOpeningAngle.Value = ang;
    }

    /// <summary>
    /// General implementation.
    /// </summary>
    internal OpenIn3DDialog()
    {
      InitializeComponent();
    }

    /// <summary>
    /// Texts, sizes and positions come from the dialog's resources; the editor treats its value as
    /// an angle.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OpenIn3DDialog));
      this.lblOpeningAngle = new System.Windows.Forms.Label();
      this.numOpeningAngle = new NumericEditor();
      this.chkOpenIn3D = new System.Windows.Forms.CheckBox();
      this.grpSettings = new System.Windows.Forms.GroupBox();
      ((System.ComponentModel.ISupportInitialize)(this.numOpeningAngle)).BeginInit();
      this.grpSettings.SuspendLayout();
      this.SuspendLayout();
      // 
      // lblOpeningAngle
      // 
      resources.ApplyResources(this.lblOpeningAngle, "lblOpeningAngle");
      this.lblOpeningAngle.Name = "lblOpeningAngle";
      // 
      // numOpeningAngle
      // 
      this.numOpeningAngle.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.numOpeningAngle, "numOpeningAngle");
      this.numOpeningAngle.MaxValue = 3D;
      this.numOpeningAngle.Name = "numOpeningAngle";
      this.numOpeningAngle.Value = 0D;
      this.numOpeningAngle.ValueType = NumericValueType.Angle;
      // 
      // chkOpenIn3D
      // 
      resources.ApplyResources(this.chkOpenIn3D, "chkOpenIn3D");
      this.chkOpenIn3D.Name = "chkOpenIn3D";
      this.chkOpenIn3D.UseVisualStyleBackColor = true;
      // 
      // grpSettings
      // 
      this.grpSettings.Controls.Add(this.lblOpeningAngle);
      this.grpSettings.Controls.Add(this.chkOpenIn3D);
      this.grpSettings.Controls.Add(this.numOpeningAngle);
      resources.ApplyResources(this.grpSettings, "grpSettings");
      this.grpSettings.Name = "grpSettings";
      this.grpSettings.TabStop = false;
      // 
      // OpenIn3DDialog
      // 
      resources.ApplyResources(this, "$this");
      this.Controls.Add(this.grpSettings);
      this.Name = "OpenIn3DDialog";
      this.Controls.SetChildIndex(this.grpSettings, 0);
      ((System.ComponentModel.ISupportInitialize)(this.numOpeningAngle)).EndInit();
      this.grpSettings.ResumeLayout(false);
      this.grpSettings.PerformLayout();
      this.ResumeLayout(false);
    }
  }
}
