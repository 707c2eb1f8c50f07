/*
 * Moves a Point2DProperties object to and from the page's controls in one method, whose flag
 * selects the direction. Edits to the controls are forwarded to the dialog as input changes.
 */
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.Graphics2D
{
  public partial class Point2DPropertyPage : CyUserDialogPage
  {
    public Point2DPropertyPage()
    {
      this.InitializeComponent();
    }

    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      // A call made while a transfer is still running returns Nothing, so control changes raised
      // by the transfer don't start a second one.
      if (this.updatingDialogData)
        return UpdateDialogDataResult.Nothing;
      if (!(this.Data is Point2DProperties data))
        return UpdateDialogDataResult.NoData;
      this.updatingDialogData = true;
      UpdateDialogDataResult dialogDataResult;
      if (!updateDialogData)
      {
        this.colColor.Color = data.MarkerProps.MarkerColor;
        this.numDiameter.Value = data.Diameter;
        this.optCross.Checked = data.DrawingType == PointDrawingType.CrossMark;
        this.optPoint.Checked = data.DrawingType == PointDrawingType.PointMark;
        dialogDataResult = UpdateDialogDataResult.Passed;
      }
      else
      {
        // Any state other than cross checked is saved as PointMark.
        data.DrawingType = this.optCross.Checked ? PointDrawingType.CrossMark : PointDrawingType.PointMark;
        data.MarkerProps.MarkerColor = this.colColor.Color;
        data.Diameter = this.numDiameter.Value;
        dialogDataResult = UpdateDialogDataResult.Updated;
      }
      this.updatingDialogData = false;
      // The diameter matters only for point marks, so its label and editor are disabled for
      // crosses; this runs after loading and after saving.
      this.lblDiameter.Enabled = data.DrawingType == PointDrawingType.PointMark;
      this.numDiameter.Enabled = data.DrawingType == PointDrawingType.PointMark;
      return dialogDataResult;
    }

    private void OnControlChanged(object sender, System.EventArgs e)
    {
      // Wraps the original event args so that listeners see the change as user input.
      this.OnDialogPageChanged(sender, (System.EventArgs) new CyDialogChangeEventArgs(DialogChangeReason.OnInput, e));
    }
  }
}
