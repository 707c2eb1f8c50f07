/*
 * Draws an XOR preview line parallel to the segment between the parameter tool's first two points.
 * The line is shifted sideways by the cursor's distance from that segment.
 */
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Brivelin.PlugIns.OpeningConstruction.Tools;

/// <summary>
/// Summary description for CursorPlaceParameter.
/// </summary>
public class CursorPlaceParameter : CursorStandard {
  public CursorPlaceParameter (Tool tool)
    : base (tool, CursorType.Custom) {
  }

  public override void Draw (Graphics graphics, IViewMapGeo viewMap, Vector3 point) {
    if (graphics == null || viewMap == null || point == null)
      return;
    if (tool is not ParameterTool parameterTool)
      return;

    if (!ReferenceEquals (viewMap, tool.StartViewMap))
      return;
    using Cursor.GdiXorDrawing cg = new (graphics, lineWidth, lineColor);
    if (viewMap is not ViewMap2D viewMap2D)
      return;
    ViewMan2D viewMan = viewMap2D.ViewMan2D;
    if (viewMan == null)
      return;
    // Needs at least two picked points. Both points and the cursor are converted to view-manager
    // coordinates before anything is measured.
    Vector2 p1 = new (viewMan.WCtoViewManC (parameterTool.Points[0]));
    Vector2 p2 = new (viewMan.WCtoViewManC (parameterTool.Points[1]));
    Vector2 v = p2.SubtractNormalized (p1);

    Vector2 p = new (viewMan.WCtoViewManC (point));
    Line2 l = new (p1, p2);

    Vector2 vn = v.Perpendiculared ();
    vn.Normalize ();
    // The segment is moved along its unit perpendicular by the cursor's distance from the line
    // through p1 and p2.
    double d = l.GetDistanceTo (p);
    l.Translate (vn * d);
    cg.DrawLine (viewMap2D.ViewManCtoDC (l.p1), viewMap2D.ViewManCtoDC (l.p2));
  }
  public override void Draw3D (IViewMapGeo viewMap, Vector3 point) {
  }
}
