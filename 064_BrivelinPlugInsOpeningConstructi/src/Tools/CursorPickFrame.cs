/*
 * Draws an XOR overlay while a parameter tool picks on a construction frame. It marks each frame
 * contour vertex, other than the first picked point, with a small cross. It also draws a
 * rubber-band line from the first picked point toward the cursor, locked to horizontal or
 * vertical.
 */
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.OpeningConstruction.Tools;

/// <summary>
/// Summary description for CursorPickFrame.
/// </summary>
public class CursorPickFrame : CursorStandard {
  /// <summary>
  /// Offsets of 0.02 in contour coordinates from a vertex to the four corners of its cross marker.
  /// </summary>
  static readonly Vector2 vMnsPls = new (-0.02, 0.02);
  static readonly Vector2 vPlsPls = new (0.02, 0.02);
  static readonly Vector2 vPlsMns = new (0.02, -0.02);
  static readonly Vector2 vMnsMns = new (-0.02, -0.02);

  public CursorPickFrame (Tool tool)
    : base (tool, CursorType.Custom) {
  }

  public override void Draw (Graphics graphics, IViewMapGeo viewMap, Vector3 point) {
    if (graphics == null || viewMap == null || point == null)
      return;
    if (tool is not ParameterTool parameterTool)
      return;
    if (parameterTool.Count == 0)
      return;
    // Drawing happens only in the view where the tool started.
    if (!ReferenceEquals (viewMap, tool.StartViewMap))
      return;
    if (viewMap.ViewFoil is not BViewConstruction viewConstruction)
      return;

    using Cursor.GdiXorDrawing cg = new (graphics, lineWidth, lineColor);
    if (viewMap is not ViewMap2D viewMap2d)
      return;
    ViewMan2D viewMan = viewMap2d.ViewMan2D;
    if (viewMan == null)
      return;

    Vector2 v0 = new (parameterTool.Points[0]);
    foreach (Vector2 v in viewConstruction.Construction.Frame.Shape.Contour.Points) {
      if (v.NearEqual (v0))
        continue;

      cg.DrawLine (viewMap2d.ViewManCtoDC (v + vMnsPls), viewMap2d.ViewManCtoDC (v + vPlsMns));
      cg.DrawLine (viewMap2d.ViewManCtoDC (v + vMnsMns), viewMap2d.ViewManCtoDC (v + vPlsPls));
    }

    Vector2 pointSnapped = new (point);
    Vector2 diff = pointSnapped - v0;

    // The axis with the larger movement wins: from (0,0) to (5,2) the line ends at (5,0). On a tie
    // x is locked, so the line is vertical.
    if (Util.Abs (diff.x) > Util.Abs (diff.y))
      pointSnapped.y = v0.y;
    else
      pointSnapped.x = v0.x;
    cg.DrawLine (viewMap2d.ViewManCtoDC (v0), viewMap2d.ViewManCtoDC (pointSnapped));
  }
  public override void Draw3D (IViewMapGeo viewMap, Vector3 point) {
  }
}
