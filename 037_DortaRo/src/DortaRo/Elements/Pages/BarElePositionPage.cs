/*
 * Edits the placement of a bar element in a dialog page, and works in one of two modes depending
 * on whether the element carries a bar tool. With a tool, UpdateDialogData(false) loads the option
 * sets from the tool, and UpdateDialogData(true) writes them back and then calls ApplyKeyDown(F5),
 * which pushes width, height and reference distance to the tool and redraws its cursor. The
 * buttons send other keys through the same path. Without a tool, the placement controls are hidden
 * and edits are copied straight to the element, whose view is rebuilt. A snapshot taken in
 * OnInitDialogPage restores the element when the dialog ends with any result other than OK.
 */
using System;
using System.Text;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.PrilaZo;

using DortaRo.Elements.BarElements;
using DortaRo.Elements.BarTools;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;

using Torvolio.CyCore.Graphics3D;
using Torvolio.PlugIns.RoofConsEx;

namespace DortaRo.Elements.Pages
{
  public partial class BarElePositionPage: CyUserDialogPage
  {
    BarNcBaseProperties oldBarNcBaseProperties = null;

    public BarElePositionPage()
      : this(false)
    {
    }
    /// <summary>
    /// With preInitialize true, the controls are not built; only the page size and caption are read
    /// from the resources, and PostInitialize builds the controls later. Otherwise the controls are
    /// built at once.
    /// </summary>
    public BarElePositionPage(bool preInitialize)
    {
      if (preInitialize)
      {
        preInitialized = true;
        System.Resources.ResourceManager res =
          new System.Resources.ResourceManager(GetType());
        preInitSize = (System.Drawing.Size)res.GetObject("$this.Size");
        preInitText = res.GetString("$this.Text");
      }
      else
      {
        InitializeChildControls();
      }
    }

    public override void PostInitialize()
    {
      base.PostInitialize();
      InitializeChildControls();
    }

    /// <summary>
    /// Follows Data to its BarNcBaseElement parent and then to that element's universalTool3D. It
    /// returns null when any step is null or of another type, and a null result selects the no-tool
    /// mode everywhere on the page.
    /// </summary>
    private BarToolBase BarEleTool
    {
      get
      {
        BarNcBaseProperties barNcBaseProperties = Data as BarNcBaseProperties;
        if(barNcBaseProperties == null)
          return null;
        var parent = barNcBaseProperties.Parent as BarNcBaseElement;
        if(parent == null)
          return null;
        else
          return parent.universalTool3D as BarToolBase;
      }
    }

    /// <summary>
    /// Called by the buttons and by UpdateDialogData, not by a key event. F5 only syncs the tool
    /// and redraws. Any other key is offered to ChangeCursorStyle, and if that call returns true,
    /// the controls are reloaded from the tool before the redraw.
    /// </summary>
    private void ApplyKeyDown(System.Windows.Forms.Keys keyData)
    {
      BarNcBaseProperties barNcBaseProperties = Data as BarNcBaseProperties;
      if(barNcBaseProperties == null)
        return;
      var barToolBase = BarEleTool;
      if(barToolBase != null)
      {
        barToolBase.CrossSectionWidth = barNcBaseProperties.Width;
        barToolBase.CrossSectionHeight = barNcBaseProperties.Height;
        // The distance is read from the editor only when the tool has a reference plane; without
        // one, UpdateDialogData hides the editor.
        if(barToolBase.Referenceplane != null)
        {
          refPlaneDist = numRefPlaneDist.Value;
          barToolBase.SuppHeight = numRefPlaneDist.Value;
        }
        if(keyData == Keys.F5)
          barToolBase.ShowCursorInAllViews();
        else
        if(barToolBase.ChangeCursorStyle(keyData))
        {
          this.UpdateDialogData(false);
          barToolBase.ShowCursorInAllViews();
        }
      }
      else
      if(barNcBaseElement != null)
      {
        // No tool: copy the edited values into the element and rebuild its view object, so the
        // change shows while the dialog is still open.
        barNcBaseElement.NcBaseProperties.CopyValuesFrom(barNcBaseProperties);
        barNcBaseElement.CreateBarNcBaseElementViewObject();
      }
    }

    protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
    {
      try
      {
        BarNcBaseProperties barNcBaseProperties = Data as BarNcBaseProperties;
        if(barNcBaseProperties == null)
          return;
        if(barNcBaseProperties != null)
        {
          barNcBaseElement = barNcBaseProperties.Parent as BarNcBaseElement;
          if(barNcBaseElement != null)
          {
            // Snapshot of the element's properties taken when the page opens.
            // OnFinishingDialogPage copies it back if the dialog is not confirmed.
            oldBarNcBaseProperties =
              barNcBaseElement.NcBaseProperties.Clone() as BarNcBaseProperties;
          }
        }
      }
      catch
      {
      }
      base.OnInitDialogPage(sender, e);
    }

    protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
    {
      if(e.Result != System.Windows.Forms.DialogResult.OK)
      {
        // Rollback happens only in no-tool mode. Data is reset from the snapshot, the controls are
        // reloaded, and the values are copied to the element, whose view is rebuilt to undo the
        // preview.
        if((barNcBaseElement != null) && (oldBarNcBaseProperties != null) && (BarEleTool == null))
        {
          BarNcBaseProperties barNcBaseProperties =
          Data as BarNcBaseProperties;
          if(barNcBaseProperties != null)
          {
            barNcBaseProperties.CopyValuesFrom(oldBarNcBaseProperties);
            this.UpdateDialogData(false);
            barNcBaseElement.NcBaseProperties.CopyValuesFrom(barNcBaseProperties);
            barNcBaseElement.CreateBarNcBaseElementViewObject();
          }
        }
      }

      base.OnFinishingDialogPage(sender, e);
    }

    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      // Returns NotUpdated while a load is in progress, so control changes made during loading
      // cannot start a nested update.
      if(updatingDialogData)
        return UpdateDialogDataResult.NotUpdated;
      if(!(Data is BarNcBaseProperties))
        return UpdateDialogDataResult.Failed;
      UpdateDialogDataResult result = UpdateDialogDataResult.Updated;
      if(updateDialogData == false)
      {
        updatingDialogData = true;
        if(BarEleTool == null)
        {
          groupBoxPlacePoints.Visible = false;
          buttonChangeRefSide.Visible = false;
          buttonCanting.Visible = false;
        }
        else
        {
          BarToolBase barEleTool = BarEleTool;
          ultraOptionSetBegin.CheckedIndex = (int)barEleTool.PlacePosBegin;
          ultraOptionSetEnd.CheckedIndex = (int)barEleTool.PlacePosEnd;
          ultraOptionSetHeight.CheckedIndex = (int)barEleTool.PlacePosHeight;
          // The label text is picked from two resource strings by the kind of active view manager.
          if(Torvolio.CyCore.Application.ActiveViewMan is Torvolio.CyCore.ViewManTopView)
            lblRefPlaneDist.Text = Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString("strRefPlaneDistB");
          else
           lblRefPlaneDist.Text = Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString("strRefPlaneDistA");

          if(barEleTool.Referenceplane == null)
          {
            lblRefPlaneDist.Visible = false;
            numRefPlaneDist.Visible = false;
          }
          else
            numRefPlaneDist.Value = refPlaneDist;
        }
        result = UpdateDialogDataResult.DialogUpdated;
      }
      else
      {
        try
        {
          if(BarEleTool != null)
          {
            BarToolBase barEleTool = BarEleTool;
            // The choices are stored both in the static fields shared by all page instances and in
            // the tool.
            placePosBegin = (ePlacePosTyp)ultraOptionSetBegin.CheckedIndex;
            placePosEnd = (ePlacePosTyp)ultraOptionSetEnd.CheckedIndex;
            placePosHeight = (ePlacePosHeightTyp)ultraOptionSetHeight.CheckedIndex;
            barEleTool.PlacePosBegin = (ePlacePosTyp)ultraOptionSetBegin.CheckedIndex;
            barEleTool.PlacePosEnd = (ePlacePosTyp)ultraOptionSetEnd.CheckedIndex;
            barEleTool.PlacePosHeight = (ePlacePosHeightTyp)ultraOptionSetHeight.CheckedIndex;
          }
          // F5 pushes size and reference distance to the tool, or copies Data to the element when
          // there is no tool, and then redraws.
          ApplyKeyDown(Keys.F5);
        }
        catch(Exception ex)
        {
          // A failure while writing is logged with its stack trace, and the call still reports
          // Updated.
          Logging.Log(this, ex.StackTrace, LoggingType.Exception);
        }
        result = UpdateDialogDataResult.Updated;
      }
      updatingDialogData = false;
      return result;
    }

    void OnAdjustAxisClick(Object sender, EventArgs e)
    {
      ApplyKeyDown(Keys.U);
    }

    void OnChangeRefSideClick(Object sender, EventArgs e)
    {
      ApplyKeyDown(Keys.W);
    }

    public override void OnPageActivating(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
    {
      base.OnPageActivating(sender, psea);
    }

    private void numRefPlaneDist_ValueChanged(object sender, EventArgs e)
    {
      UpdateDialogData(true);
    }

    protected override void Dispose(bool disposing)
    {
      if(disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }
  }
}
