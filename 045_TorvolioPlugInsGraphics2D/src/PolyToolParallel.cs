/*
 * Draws a polyline whose edges are offset by a set distance from the points the user picks. A
 * polyline the base reports as done, whether through a click, a key or Finish, is offset and
 * inserted as a BasePoly. Its points are then cleared and Continue is returned, so the tool is
 * ready for the next one. ModifyCursorOnReplace keeps parallelPoly as a live preview that includes
 * the cursor point, while InsertParallelPoly rebuilds it from the picked points alone. The offset
 * comes from the tool's config category and can be changed through Distance.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Graphics2D
{
  public class PolyToolParallel : ToolPolygon
  {
    /// <summary>
    /// Shared filled properties registered for BasePoly, or a new Polyline-type set when none is
    /// registered.
    /// </summary>
    private readonly Filled2DProperties properties;
    private const double DefaultDistance = 0.25;
    private double distance = 0.25;
    /// <summary>
    /// Used by both the preview and the insert; each rebuilds it in view-manager coordinates before
    /// offsetting.
    /// </summary>
    private Poly2 parallelPoly = new Poly2();

    public PolyToolParallel(Document doc, BFoil foil)
      : base(doc, foil, ResourceHelper.GetString("strPoly"), (Torvolio.CyCore.Cursors.Cursor) null, Tool.ExclusiveMode.Normal, PolyType.Filled)
    {
      this.restrictToWorkingPlane = false;
      this.properties = (Filled2DProperties) Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof (BasePoly), 0);
      if (this.properties == null)
        this.properties = new Filled2DProperties(typeof (BasePoly), 0, Filled2DType.Polyline);
      string categoryName = GlobalConfig.GetCategoryName(CyConfigCategoryType.TorvolioTool, (object) this);
      CyConfigCategory category = GlobalConfig.Categories[categoryName];
      if (category != null)
        this.distance = category.GetValue<double>("Distance", 0.25);
      this.cursor = (Torvolio.CyCore.Cursors.Cursor) new CursorParallel((Tool) this);
    }

    public override BasePropertiesCollList Properties
    {
      get
      {
        return new BasePropertiesCollList()
        {
          (BaseProperties) this.properties
        };
      }
    }

    public override Tool.Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
    {
      // The base handles the key first; only its done answer is turned into an insert, so the tool
      // stays active for the next polyline.
      Tool.Result result = base.OnKeyDown(sender, e, viewMap);
      if (ToolStack.Kind(result) == Tool.Result.Done)
      {
        this.InsertParallelPoly();
        this.Poly.Points.Clear();
        return Tool.Result.Continue;
      }
      return result;
    }

    public override Tool.Result Finish(bool aborted)
    {
      Tool.Result result = base.Finish(aborted);
      // Only a Done from the base leads to an insert; any other result goes back unchanged.
      if (ToolStack.Kind(result) == Tool.Result.Done)
      {
        this.InsertParallelPoly();
        // As in the key and click paths, the points are cleared so the next polyline starts fresh.
        this.Poly.Points.Clear();
        result = Tool.Result.Continue;
      }
      return result;
    }

    protected override Tool.Result TransferPoint(Torvolio.CyMath.Vector3 point)
    {
      Tool.Result result = base.TransferPoint(point);
      // The same completion handling as in OnKeyDown and Finish. Otherwise, the distance options
      // control is created once, when the first point is placed.
      if (ToolStack.Kind(result) == Tool.Result.Done)
      {
        this.InsertParallelPoly();
        this.Poly.Points.Clear();
        result = Tool.Result.Continue;
      }
      else if (this.Poly.PointCount == 1 && this.optionsControl == null)
        this.optionsControl = (ToolOptionsControl) new DistanceOptionsControl((Tool) this);
      return result;
    }

    public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
    {
      if (viewMap != this.currentViewMap)
        return;
      ViewMan2D viewMan = viewMap.ViewMan as ViewMan2D;
      // No preview is drawn until a first point exists, and only in the current 2D view.
      if (viewMan == null || this.Poly.PointCount == 0)
        return;
      // The picked points are projected to view coordinates along the Z axis; the cursor point is
      // then added unless it sits on the last picked point.
      this.parallelPoly = new Poly2(viewMan.WCtoViewManC(this.Poly), Torvolio.CyMath.Util.AxisType.Z);
      Torvolio.CyMath.Vector2 vector2 = new Torvolio.CyMath.Vector2(viewMan.WCtoViewManC(this.currentPoint));
      if (!this.parallelPoly.LastPoint.NearEqual(vector2))
        this.parallelPoly.Points.Add(vector2);
      // Two coincident points have no edge direction, so the preview is left unoffset. For
      // example, picks at (1,1) and (1,1) with the cursor also there leave two equal points.
      if (this.parallelPoly.PointCount == 2 && this.parallelPoly.Points[0].NearEqual(this.parallelPoly.Points[1]))
        return;
      this.parallelPoly.MoveEdgesParallel(this.distance);
    }

    public double Distance
    {
      get
      {
        return this.distance;
      }
      set
      {
        // A near-equal value is ignored; a real change redraws the views so the preview shows the
        // new offset.
        if (Torvolio.CyMath.Util.NearEqual(this.distance, value))
          return;
        this.distance = value;
        this.UpdateAllViews(ViewUpdateReason.UpdateMisc);
      }
    }

    public Poly2 ParallelPoly
    {
      get
      {
        return this.parallelPoly;
      }
    }

    private void InsertParallelPoly()
    {
      this.UpdateAllViews(ViewUpdateReason.Normal);
      ViewMan2D viewMan = this.startViewMap.ViewMan as ViewMan2D;
      if (viewMan == null)
        return;
      // Built from the picked points only, so the cursor position shown in the preview is not part
      // of the inserted polyline.
      this.parallelPoly = new Poly2(viewMan.WCtoViewManC(this.Poly), Torvolio.CyMath.Util.AxisType.Z);
      // A polyline with more than two points that ends where it started is stored as closed,
      // without the repeated point. For example, the open A,B,C,A (4 points) becomes the closed
      // A,B,C.
      if (!this.parallelPoly.Closed && this.parallelPoly.Points.Count > 2 && this.parallelPoly.FirstPoint.NearEqual(this.parallelPoly.LastPoint))
      {
        this.parallelPoly.Closed = true;
        this.parallelPoly.Points.RemoveAt(this.parallelPoly.PointCount - 1);
      }
      this.parallelPoly.MoveEdgesParallel(this.distance);
      // The offset result is mapped back to world coordinates through a Poly3 before the BasePoly
      // is created.
      Poly3 points = viewMan.ViewManCtoWC(new Poly3(this.parallelPoly));
      BasePoly pObjToInsert = new BasePoly(this.document, viewMan.PrefersViewSpecific, points, this.properties);
      // A view-specific polyline goes into the start view map and any other onto the tool's foil.
      if (pObjToInsert.IsViewSpecific)
        this.document.InsertExclusively((BaseObject) pObjToInsert, this.startViewMap, this.undoText);
      else
        this.document.Insert((BaseObject) pObjToInsert, this.foil, this.undoText);
    }
  }
}
