/*
 * Dialog page that edits the aperture switch and headway of a BaseStairProperties object.
 * UpdateDialogData copies values between the data and the check box and numeric editor, in the
 * direction given by its argument. The page can also be built pre-initialized, with only its size
 * and title read from resources.
 */
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace Torvolio.PlugIns.StairConstruction
{
  public partial class StairAperturePage : CyUserDialogPage
  {
    private Container components;
    private Label lblHeadway;
    private NumericEditor numHeadway;
    private UltraGroupBox gBoxStairAperture;
    private UltraCheckEditor chkStairAperture;

    public StairAperturePage()
      : this(false)
    {
    }

    public StairAperturePage(bool preInitialize)
    {
      // A pre-initialized page reads only its size and title from resources and builds no
      // controls. InitializeComponent must run before UpdateDialogData touches the controls.
      if (preInitialize)
      {
        this.preInitialized = true;
        ResourceManager resourceManager = new ResourceManager(typeof (StairAperturePage));
        this.preInitSize = (Size) resourceManager.GetObject("$this.Size");
        this.preInitText = resourceManager.GetString("$this.Text");
      }
      else
        this.InitializeComponent();
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && this.components != null)
        this.components.Dispose();
      base.Dispose(disposing);
    }

    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      // updatingDialogData guards against re-entry while values are being copied; nested calls
      // return None.
      if (this.updatingDialogData)
        return UpdateDialogDataResult.None;
      BaseStairProperties data = this.Data as BaseStairProperties;
      // Data of any other type is left alone and reported as Ok.
      if (data == null)
        return UpdateDialogDataResult.Ok;
      this.updatingDialogData = true;
      UpdateDialogDataResult updateDialogDataResult;
      // False loads the data into the controls and asks for this dialog to refresh; true writes
      // the controls back into the data and asks the other pages to refresh.
      if (!updateDialogData)
      {
        this.chkStairAperture.Checked = data.StairAperture;
        this.numHeadway.Value = data.Headway;
        updateDialogDataResult = UpdateDialogDataResult.RefreshDialog;
      }
      else
      {
        data.StairAperture = this.chkStairAperture.Checked;
        data.Headway = this.numHeadway.Value;
        updateDialogDataResult = UpdateDialogDataResult.RefreshOthers;
      }
      this.updatingDialogData = false;
      return updateDialogDataResult;
    }

    /// <summary>
    /// The headway editor accepts values from 2 to 99 and starts at 2; texts and layout come from
    /// the page's resources.
    /// </summary>
    private void InitializeComponent()
    {
      ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof (StairAperturePage));
      this.gBoxStairAperture = new UltraGroupBox();
      this.chkStairAperture = new UltraCheckEditor();
      this.numHeadway = new NumericEditor();
      this.lblHeadway = new Label();
      ((ISupportInitialize) this.gBoxStairAperture).BeginInit();
      this.gBoxStairAperture.SuspendLayout();
      ((ISupportInitialize) this.numHeadway).BeginInit();
      ((ISupportInitialize) this).BeginInit();
      this.SuspendLayout();
      this.gBoxStairAperture.Controls.Add((Control) this.chkStairAperture);
      this.gBoxStairAperture.Controls.Add((Control) this.numHeadway);
      this.gBoxStairAperture.Controls.Add((Control) this.lblHeadway);
      componentResourceManager.ApplyResources(this.gBoxStairAperture, "gBoxStairAperture");
      this.gBoxStairAperture.Name = "gBoxStairAperture";
      componentResourceManager.ApplyResources(this.chkStairAperture, "chkStairAperture");
      this.chkStairAperture.Name = "chkStairAperture";
      this.numHeadway.BackColor = Color.Transparent;
      this.numHeadway.DecimalPlaces = -4;
      componentResourceManager.ApplyResources(this.numHeadway, "numHeadway");
      this.numHeadway.MaxValue = 99.0;
      this.numHeadway.MinValue = 2.0;
      this.numHeadway.Name = "numHeadway";
      this.numHeadway.Value = 2.0;
      this.numHeadway.ValueType = NumericValueType.Double;
      componentResourceManager.ApplyResources(this.lblHeadway, "lblHeadway");
      this.lblHeadway.Name = "lblHeadway";
      this.Controls.Add((Control) this.gBoxStairAperture);
      this.Name = nameof (StairAperturePage);
      componentResourceManager.ApplyResources(this, "$this");
      ((ISupportInitialize) this.gBoxStairAperture).EndInit();
      this.gBoxStairAperture.ResumeLayout(false);
      ((ISupportInitialize) this.numHeadway).EndInit();
      ((ISupportInitialize) this).EndInit();
      this.ResumeLayout(false);
    }
  }
}
