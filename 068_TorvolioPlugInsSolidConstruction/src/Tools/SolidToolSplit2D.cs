/*
 * Splits a solid by a plane standing perpendicular to the view, defined by two clicks in the view
 * the tool started in. The first click gets a second point added along the view-plane normal, or
 * along the Z axis outside 2D views. The second click completes three points, whose plane is
 * passed to SolidToolSplit3D.PlaneSplitOperation with the current subject.
 */
namespace Torvolio.PlugIns.SolidConstruction.Tools
{
  public class SolidToolSplit2D : Torvolio.CyCore.Tools.ToolPolygon
  {
    private Torvolio.CaltaRa.Elements.BaseSolidConstruction subject;


    public SolidToolSplit2D (Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, Torvolio.CaltaRa.Elements.BaseSolidConstruction subject)
      : base (doc, foil, ResourceHelper.GetString ("strEditObjectsSplit"), null,
              Torvolio.CyCore.Tools.Tool.ExclusiveMode.NoExclusivity, Torvolio.CyCore.Tools.ToolPolygon.PolyType.Half)
    {
      this.restrictToWorkingPlane = false;
      this.restrictToStartViewMap = true;
      this.subject = subject;

      this.CreateDefaultCursor (true);
    }

    public override void SetStatusbarText ()
    {
      Torvolio.CyCore.Application.StatusbarText =
        string.Format ("{0}: {1}", this.undoText, ResourceHelper.GetString ("strStatusTextSplit2D"));
    }

    protected override Torvolio.CyCore.Tools.Tool.Result TransferPoint (Torvolio.CyMath.Vector3 point)
    {
      base.TransferPoint (point);

      if (1 == this.Poly.PointCount)
      {
        Torvolio.CyCore.ViewMap2D viewMap2D = this.currentViewMap as Torvolio.CyCore.ViewMap2D;
        Torvolio.CyMath.Vector3 viewPlaneNormal =
          null != viewMap2D ? viewMap2D.ViewMan2D.ViewPlane.Normal : Torvolio.CyMath.Vector3.unitZ;

        this.Poly.Points.Add (this.Poly.Points [0] + viewPlaneNormal);
      }

      if (3 == this.Poly.PointCount)
      {
        // A null subject makes this call return without changing the document.
        SolidToolSplit3D.PlaneSplitOperation (
          this.subject, this.Poly.GetPolygonPlane (), this.undoText);
        return Torvolio.CyCore.Tools.Tool.Result.Finished;
      }

      return Torvolio.CyCore.Tools.Tool.Result.ProcessMouse;
    }

    public override void OnDataReceived (Torvolio.CyCore.Tools.Tool.Result result)
    {
      // Whatever object arrives replaces the subject; a non-solid leaves it null, which makes
      // TransferObject abort.
      this.subject = this.resultingObject as Torvolio.CaltaRa.Elements.BaseSolidConstruction;
      base.OnDataReceived (result);
    }

    public override Torvolio.CyCore.Tools.Tool.Result TransferObject ()
    {
      if (null == this.subject)
        return Torvolio.CyCore.Tools.Tool.Result.Abort;

      return base.TransferObject ();
    }
  }
}
