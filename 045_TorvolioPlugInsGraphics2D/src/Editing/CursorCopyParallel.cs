/*
 * Builds and draws the on-screen preview of parallel copies of one line or polyline. Update
 * recomputes the preview edges in view-manager coordinates from the object and the current options
 * and stores them in previewGeo. Draw paints whatever that list holds when it is called, so Update
 * must run again after any option or view change for the preview to follow.
 */
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.PlugIns.Graphics2D.Editing
{
  public class CursorCopyParallel : Cursor
  {
    #region fields

    private readonly BaseObject baseObject;

    /// <summary>
    /// Preview edges in view-manager coordinates, rebuilt from scratch on each Update.
    /// </summary>
    private readonly Line2List previewGeo = new Line2List();

    #endregion fields

    #region ctor

    public CursorCopyParallel(Tool tool, BaseObject baseObject)
      : base(tool)
    {
      if (baseObject == null)
      {
        throw new Torvolio.PrilaZo.BaseArgumentNullException("baseObject");
      }

      this.baseObject = baseObject;
    }

    #endregion ctor

    #region methods

    /// <summary>
    /// Intentionally empty: the preview is drawn only in 2D views.
    /// </summary>
    public override void Draw3D(
      IViewMapGeo viewMap,
      Vector3 point)
    {
    }

    public override void Draw(
      Graphics graphics,
      IViewMapGeo viewMap,
      Vector3 point)
    {
      base.Draw(graphics, viewMap, point);

      DrawViewManLines2D(graphics, viewMap, Vector3.zeroVector, previewGeo);
    }

    public void Update(ViewMan viewMan, ToolCopyParallelOptions options)
    {
      // Cleared first, so a non-2D view, missing options or an object that is neither line nor
      // polyline leaves an empty preview.
      previewGeo.Clear();

      var viewMan2D = viewMan as ViewMan2D;
      if (viewMan2D == null || options == null)
      {
        return;
      }

      var line = baseObject as BaseLine;
      if (line != null)
      {
        Line2 lineGeo = new Line2(new Vector2(viewMan2D.WCtoViewManC(line.StartPoint)),
                                  new Vector2(viewMan2D.WCtoViewManC(line.EndPoint)));

        double dist = options.Distance;
        for (int k = 0; k < options.NumberOfCopies; k++)
        {
          Line2 lineGeoPara = lineGeo.CreateParallel(dist);
          previewGeo.Add(lineGeoPara);

          // Each gap grows by IncreaseDistance. With Distance 0.2 and IncreaseDistance 0.1, the
          // copies sit at 0.2, 0.5 and 0.9.
          dist += options.Distance + (k + 1) * options.IncreaseDistance;
        }

        return;
      }

      var poly = baseObject as BasePoly;
      if (poly != null)
      {
        Poly2 polyGeo = new Poly2(viewMan2D.WCtoViewManC(poly.Polygon), Util.AxisType.Z);

        double dist = options.Distance;
        for (int k = 0; k < options.NumberOfCopies; k++)
        {
          // Each copy offsets a fresh clone of the original, not the previous copy. A failed
          // MoveEdgesParallel adds nothing, but dist still advances.
          Poly2 polyGeoCopy = (Poly2)polyGeo.Clone();
          if (polyGeoCopy.MoveEdgesParallel(dist))
          {
            previewGeo.AddRange(polyGeoCopy.GetEdges());
          }

          dist += options.Distance + (k + 1) * options.IncreaseDistance;
        }

        return;
      }
    }

    #endregion methods
  }
}
