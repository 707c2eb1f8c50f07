/*
 * Builds the live preview of a stair or landing while a stair tool collects its polygon.
 * UpdateCursor and UpdateLandingCursor clone the base stair properties, append a provisional end
 * point derived from the cursor and pass a stair model to ComputeStairCurves. That method builds
 * the curves and rejects results whose tread lines cross. It then fills Lines3D with landing and
 * step outlines, the walking line and a direction arrow, stores a bounding box for GetCursorHull
 * and replaces Cursor3D with a two-sided geometry node. Draw3D only adds the base visuObject to a
 * 3D view.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Elements.Stair.StairMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;
using System;
using System.Drawing;

namespace Torvolio.PlugIns.StairConstruction
{
  /// <summary>
  /// Implements ISnapableCursor through GetCursorHull, whose hull is the box saved by the last
  /// successful ComputeStairCurves.
  /// </summary>
  public class CursorStair : Cursor, ISnapableCursor
  {
    /// <summary>
    /// Created once per cursor, so every geometry node built by ComputeStairCurves for this cursor
    /// carries the same GUID.
    /// </summary>
    private Guid nGeomGuid;
    /// <summary>
    /// Set only when ComputeStairCurves succeeds; GetCursorHull turns it into a polygon.
    /// </summary>
    private BBox2 oBBox;

    public CursorStair(Tool Tool)
      : base(Tool)
    {
      this.nGeomGuid = Guid.NewGuid();
    }

    public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
    {
      // Ignores point and passes the zero vector to the base draw.
      base.Draw(graphics, viewMap, Vector3.zeroVector);
    }

    public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
    {
      // Does nothing if there is no visuObject or the view is not a ViewMap3D.
      if (this.visuObject == null)
        return;
      ViewMap3D viewMap3D = viewMap as ViewMap3D;
      if (viewMap3D == null)
        return;
      viewMap3D.AddVisuObject(this.visuObject);
    }

    /// <summary>
    /// Works like UpdateCursor, except that it requires a StairLandingTool and previews a
    /// LandingStaircaseBase of type STT_Top. Returns false when the tool has no points or the stair
    /// cannot be computed.
    /// </summary>
    public bool UpdateLandingCursor(Vector3 point)
    {
      // Cleared first, so a false result leaves no preview lines.
      this.Lines3D.Clear();
      if (!(this.Tool is StairLandingTool tool) || tool.Poly.PointCount <= 0)
        return false;
      Vector3 lastPoint = new Vector3(tool.Poly.Points[tool.Poly.PointCount - 1]);
      Vector3 cursorPoint = new Vector3(point);
      BaseStairProperties baseProperty = (BaseStairProperties) ((CyDialogData) (Application.BaseProps.FindBaseProperties(typeof (BaseStair), 0) as BaseStairProperties)).Clone();
      baseProperty.InputPolygon = tool.Poly.Clone() as Poly3;
      // Minimum length of the provisional last segment. With a stair width of 1.0 it is 0.55: a
      // cursor 0.3 away puts the new point 0.55 along the same direction, while a cursor 2.0 away
      // is used as it is.
      double minLength = baseProperty.StairWidth * 0.55;
      double distanceTo = lastPoint.GetDistanceTo(cursorPoint);
      if (distanceTo > minLength)
        baseProperty.InputPolygon.Points.Add(cursorPoint);
      else if (distanceTo > 1E-05)
      {
        Vector3 offset = Vector3.Normalize(cursorPoint - lastPoint) * minLength;
        baseProperty.InputPolygon.Points.Add(lastPoint + offset);
      }
      else
      {
        // A cursor on the last point gives no direction; only a one-point polygon gets a default
        // point one unit along +y, otherwise the preview is dropped.
        if (tool.Poly.Points.Count != 1)
          return false;
        baseProperty.InputPolygon.Points.Add(lastPoint + new Vector3(0.0, 1.0, 0.0));
      }
      baseProperty.InputMode = tool.Mode;
      return this.ComputeStairCurves(baseProperty, (StaircaseBase) new LandingStaircaseBase(baseProperty, eStairType.STT_Top));
    }

    /// <summary>
    /// Previews a stair for a StairTool from its polygon plus the cursor; the model comes from
    /// BaseStair.NewStairModel.
    /// </summary>
    public bool UpdateCursor(Vector3 point)
    {
      this.Lines3D.Clear();
      if (!(this.Tool is StairTool tool) || tool.Poly.PointCount <= 0)
        return false;
      Vector3 lastPoint = new Vector3(tool.Poly.Points[tool.Poly.PointCount - 1]);
      Vector3 cursorPoint = new Vector3(point);
      BaseStairProperties baseProperty = (BaseStairProperties) ((CyDialogData) (Application.BaseProps.FindBaseProperties(typeof (BaseStair), 0) as BaseStairProperties)).Clone();
      baseProperty.InputPolygon = tool.Poly.Clone() as Poly3;
      // Same 0.55 times width rule and the same three cursor cases as in UpdateLandingCursor.
      double minLength = baseProperty.StairWidth * 0.55;
      double distanceTo = lastPoint.GetDistanceTo(cursorPoint);
      if (distanceTo > minLength)
        baseProperty.InputPolygon.Points.Add(cursorPoint);
      else if (distanceTo > 1E-05)
      {
        Vector3 offset = Vector3.Normalize(cursorPoint - lastPoint) * minLength;
        baseProperty.InputPolygon.Points.Add(lastPoint + offset);
      }
      else
      {
        if (tool.Poly.Points.Count != 1)
          return false;
        baseProperty.InputPolygon.Points.Add(lastPoint + new Vector3(0.0, 1.0, 0.0));
      }
      baseProperty.InputMode = tool.Mode;
      return this.ComputeStairCurves(baseProperty, BaseStair.NewStairModel(baseProperty));
    }

    /// <summary>
    /// True when the point lies in the axis-aligned box spanned by the two corners, taken in any
    /// order and widened by tolerance on every side. Example: corners (2,1) and (0,0) with
    /// tolerance 0.1 accept (2.05, 0.5) but not (2.2, 0.5).
    /// </summary>
    private static bool PointOnBBox(Vector2 iPoint, Vector2 iBBoxMin, Vector2 iBBoxMax, double tolerance)
    {
      if ((double) iPoint.x < Math.Min(iBBoxMin.x, iBBoxMax.x) - tolerance || (double) iPoint.y < Math.Min(iBBoxMin.y, iBBoxMax.y) - tolerance || ((double) iPoint.x > Math.Max(iBBoxMin.x, iBBoxMax.x) + tolerance || (double) iPoint.y > Math.Max(iBBoxMin.y, iBBoxMax.y) + tolerance))
        return false;
      return true;
    }

    private static bool PointOnLine2(Vector2 P, Line2 L, double dTol)
    {
      // Lines of length 1E-05 or less never match; otherwise the point must lie in the widened box
      // and within dTol of its perpendicular foot on the line.
      if ((double) L.Length > 1E-05 && CursorStair.PointOnBBox(P, L.p1, L.p2, dTol))
      {
        Vector2 vector2 = L.PerpendicularPoint(P);
        if (vector2 != (Vector2) null && (double) vector2.GetDistanceTo(P) < dTol)
          return true;
      }
      return false;
    }

    /// <summary>
    /// Classifies how two segments meet: -1 when parallel with CD.p1 off AB, 2 when parallel with
    /// CD.p1 on AB, 0 when the intersection lies outside either segment's box widened by tol or
    /// within 2 times tol of an end of CD, and 1 for a crossing inside both. An exception also
    /// gives 1.
    /// </summary>
    private static int LineLineIntersection(Line2 AB, Line2 CD, double tol)
    {
      try
      {
        Vector2 intersection = new Vector2();
        if (AB.IntersectLine(CD, intersection) == Line2.IntersectLineResult.ILR_PARALELL)
        {
          if (CursorStair.PointOnLine2(CD.p1, AB, tol))
            return 2;
          return -1;
        }
        double min1 = Math.Min(AB.p1.x, AB.p2.x) - tol;
        double min2 = Math.Min(AB.p1.y, AB.p2.y) - tol;
        double max1 = Math.Max(AB.p1.x, AB.p2.x) + tol;
        double max2 = Math.Max(AB.p1.y, AB.p2.y) + tol;
        if (intersection.x < min1 || intersection.x > max1 || (intersection.y < min2 || intersection.y > max2))
          return 0;
        double min3 = Math.Min(CD.p1.x, CD.p2.x) - tol;
        double min4 = Math.Min(CD.p1.y, CD.p2.y) - tol;
        double max3 = Math.Max(CD.p1.x, CD.p2.x) + tol;
        double max4 = Math.Max(CD.p1.y, CD.p2.y) + tol;
        if (intersection.x < min3 || intersection.x > max3 || (intersection.y < min4 || intersection.y > max4))
          return 0;
        double dxStart = intersection.x - CD.p1.x;
        double dyStart = intersection.y - CD.p1.y;
        double distStart = Util.Sqrt(dxStart * dxStart + dyStart * dyStart);
        double dxEnd = intersection.x - CD.p2.x;
        double dyEnd = intersection.y - CD.p2.y;
        // With tol 0.01, an intersection within 0.02 of either end of CD counts as a touch (0),
        // not a crossing.
        int result = Util.Sqrt(dxEnd * dxEnd + dyEnd * dyEnd) <= tol * 2.0 ? 0 : 1;
        if (distStart <= tol * 2.0)
          result = 0;
        return result;
      }
      catch
      {
        return 1;
      }
    }

    /// <summary>
    /// Returns true and rebuilds the preview only when curve creation, the tangential-arc check,
    /// Compute and the tread check all pass. Each failed pass removes the last point of
    /// aBaseStairProps.InputPolygon; the loop runs at most two passes, the first with true and the
    /// second with false as the third CreateCurves argument.
    /// </summary>
    private bool ComputeStairCurves(BaseStairProperties aBaseStairProps, StaircaseBase stair)
    {
      int attempt = 0;
      bool computed = false;
      StairStepBaseCollection steps = null;
      while (attempt <= 1)
      {
        ++attempt;
        int count = aBaseStairProps.InputPolygon.Points.Count - 1;
        if (!stair.CreateCurves(true, true, attempt == 1))
          aBaseStairProps.InputPolygon.Points.RemoveAt(count);
        else if (!stair.CurveWalkingLine.AreAllArcElementsTangential())
          aBaseStairProps.InputPolygon.Points.RemoveAt(count);
        else
        {
          // The stair length is taken from the walking line and the step count is reset to 0
          // before Compute.
          stair.mProps.StairLength = stair.CurveWalkingLine.Lenght;
          stair.mProps.StairSteps = 0;
          if (!stair.Compute())
          {
            aBaseStairProps.InputPolygon.Points.RemoveAt(count);
          }
          else
          {
            bool flag = false;
            steps = stair.GetSteps(new StairStepBase(null, 0));
            if (steps == null)
              return false;
            StairCurve curveBorderLeft = stair.CurveBorderLeft;
            StairCurve curveBorderRight = stair.CurveBorderRight;
            Line2List line2List = new Line2List();
            int cntSteps = stair.CurveWalkingLine.CntSteps;
            // One line per step, from the left border point to the right border point at the same
            // index.
            for (int index = 0; index < cntSteps; ++index)
            {
              StepPoint leftPoint = curveBorderLeft.Stairs[index];
              StepPoint rightPoint = curveBorderRight.Stairs[index];
              Vector2 p1 = new Vector2(leftPoint.mKoord);
              Vector2 p2 = new Vector2(rightPoint.mKoord);
              line2List.Add(new Line2(p1, p2));
            }
            double tol = 0.01;
            // Adjacent tread lines must not cross; only result 1 counts, so parallel or
            // end-touching lines pass.
            for (int index = 1; index < line2List.Count; ++index)
            {
              Line2 previous = line2List[index - 1];
              Line2 current = line2List[index];
              if (CursorStair.LineLineIntersection(previous, current, tol) == 1)
              {
                flag = true;
                break;
              }
            }
            if (!flag)
            {
              computed = true;
              break;
            }
            aBaseStairProps.InputPolygon.Points.RemoveAt(count);
          }
        }
      }
      if (!computed)
        return false;
      Poly3List polyList = new Poly3List();
      // Walks the chain of walking-line elements; only those tagged with a LandingElement that
      // yields an outline add a polygon at its mLevelZ.
      for (CurveBaseEle curveBaseEle = stair.CurveWalkingLine.Elements[0]; curveBaseEle != null; curveBaseEle = curveBaseEle.NextChainLink)
      {
        if (curveBaseEle.Tag is LandingElement)
        {
          LandingElement tag = curveBaseEle.Tag as LandingElement;
          if (tag.GetPoly2(stair) != null)
          {
            Poly3 po = new Poly3(tag.GetPoly2(stair), tag.mLevelZ);
            this.Lines3DAddPoly(po);
            polyList.Add(po);
          }
        }
      }
      // Steps with fewer than three outline points are skipped; the rest are lifted to ZLevel plus
      // the stair's LevelStart.
      foreach (StairStepBase step in steps)
      {
        Poly2 poly2 = step.GetPoly2();
        if (poly2 != null && poly2.Points.Count > 2)
        {
          double levelStart = step.Parent.mProps.LevelStart;
          Poly3 po = new Poly3(poly2, step.ZLevel + levelStart);
          // Outlines with negative signed area are reversed so all step polygons share one
          // winding.
          if (poly2.SignedArea < 0.0)
            po.Revert();
          po.Closed = true;
          this.Lines3DAddPoly(po);
          polyList.Add(po);
        }
      }
      // The cursor hull is the box round the landings and steps drawn above.
      this.oBBox = new Poly2List(polyList).GetBBox();
      Poly2 pointsXy = stair.CurveWalkingLine.GetPointsXY();
      // Draws the walking line segment by segment in the XY plane.
      for (int index = 1; index < pointsXy.Points.Count; ++index)
      {
        Vector3 p1 = new Vector3(pointsXy.Points[index - 1]);
        Vector3 p2 = new Vector3(pointsXy.Points[index]);
        this.Lines3DAddLine(new Line3(p1, p2));
      }
      // Arrow head at the end of the last walking-line segment, in a frame built from its two
      // points. For a last segment of length 3, the tip is at x 3 and the barbs at x 2.5, y plus
      // or minus 0.25; the tip is repeated to close it. Needs at least two walking-line points.
      Poly3 arrow = new Poly3();
      Vector3 arrowStart = new Vector3(pointsXy.Points[pointsXy.Points.Count - 2]);
      Vector3 arrowEnd = new Vector3(pointsXy.Points[pointsXy.Points.Count - 1]);
      Matrix34 aMat = Matrix34.FromTwoPoints(arrowStart, arrowEnd);
      double distanceTo = arrowStart.GetDistanceTo(arrowEnd);
      arrow.Points.Add(aMat.MultPoint(new Vector3(distanceTo, 0.0, 0.0)));
      arrow.Points.Add(aMat.MultPoint(new Vector3(distanceTo - 0.5, 0.25, 0.0)));
      arrow.Points.Add(aMat.MultPoint(new Vector3(distanceTo - 0.5, -0.25, 0.0)));
      arrow.Points.Add(aMat.MultPoint(new Vector3(distanceTo, 0.0, 0.0)));
      this.Lines3DAddPoly(arrow);
      IGeometryNode geometryNode = SceneManager.CreateGeometryNode();
      geometryNode.GUID = this.nGeomGuid;
      // Each polygon becomes two faces, one in its point order and one reversed, so the preview
      // shows from both sides; x and y double as texture coordinates.
      foreach (Poly3 poly3 in polyList)
      {
        foreach (Vector3 point in poly3.Points)
          geometryNode.AddVertex(point.x, point.y, point.z, point.x, point.y);
        geometryNode.AddFace();
        for (int index = poly3.Points.Count - 1; index >= 0; --index)
        {
          Vector3 point = poly3.Points[index];
          geometryNode.AddVertex(point.x, point.y, point.z, point.x, point.y);
        }
        geometryNode.AddFace();
      }
      // Replaces the previous 3D cursor node.
      this.Cursor3D = (ISceneNode) geometryNode;
      return true;
    }

    /// <summary>
    /// Ignores point and viewMap; the hull is the rectangle of oBBox.
    /// </summary>
    public IGeo3D GetCursorHull(Vector3 point, Torvolio.CyCore.ViewMapGeo viewMap)
    {
      return (IGeo3D) new Poly3(this.oBBox.CreatePolygon());
    }
  }
}
