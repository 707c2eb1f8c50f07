using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Intersections of 2D lines.
  /// </summary>
  public static class Intersection2
  {
    #region ENUMS

    /// <summary>
    /// Where two lines meet, relative to their segments.
    /// </summary>
    public enum LineIntersectionType
    {
      /// <summary>Parallel lines, no intersection.</summary>
      None = 0,
      /// <summary>Both segments lie on one line.</summary>
      Collinear = 1,
      /// <summary>The point lies on both segments.</summary>
      InsideBoth = 2,
      /// <summary>The point lies on the first segment only.</summary>
      InsideLine1 = 3,
      /// <summary>The point lies on the second segment only.</summary>
      InsideLine2 = 4,
      /// <summary>The point lies on neither segment, only on the infinite lines.</summary>
      Outer = 5,
      // IntersectionTwoLines answers every caller, and each outcome can only carry one value, which the callers
      // test under names of their own. Parallel lines apart: None (060 Wall/WallIntersector.2.cs), Parallel
      // (WallIntersector.3.cs, WallLayoutIntersector.cs), NoIntersection (Brivelin/CyAEC/.../WallIntersector.cs,
      // joined into WallIntersector.15.cs), BarallelLineIntersection (WallIntersector.5.cs). One line: Collinear
      // (WallLayoutIntersector.cs), LinesCollinear (WallIntersector.9.cs), OverLap (WallIntersector.4.cs). The
      // point on both segments: InsideBoth (073 Geo2D/Poly2.cs:2393), Intersection (WallIntersector.3.cs, .16,
      // Model/BStory_General.cs), Intersect (WallIntersector.4.cs, .6, .7), LineIntersection (WallIntersector.5.cs),
      // Normal (056 ViewMan2D.cs:1521), LinesIntersectAtOnePoint (WallIntersector.9.cs).
      Parallel = None,
      NoIntersection = None,
      LinesCollinear = Collinear,
      Intersection = InsideBoth,
      Intersect = InsideBoth,
      LineIntersection = InsideBoth,
      Normal = InsideBoth,
      LinesIntersectAtOnePoint = InsideBoth,
      OverLap = Collinear,
      BarallelLineIntersection = None,
    }

    /// <summary>
    /// How two polygons lie to each other.
    /// </summary>
    public enum PolyRelationType
    {
      /// <summary>Apart, neither overlapping nor inside each other.</summary>
      // 0: 060 Wall/WallIntersector.18.cs:886-898, "Polygons with no relation give None", tests
      // RelationTwoPolygons(..) == default(Intersection2.PolyRelationType).
      None = 0,
      /// <summary>Not apart: one polygon lies inside the other or their outlines cross.</summary>
      PolyInsidePoly = 1,
      // RelationTwoPolygons answers apart outlines to every caller with one value: PolyOutPoly to
      // WallIntersector.cs:78, None to WallIntersector.2.cs:982, NonOverLap to WallIntersector.4.cs:309.
      PolyOutPoly = None,
      NonOverLap = None,
    }

    #endregion // ENUMS

    #region LineIntersectionResult

    /// <summary>
    /// Result of IntersectionTwoLines.
    /// </summary>
    public class LineIntersectionResult
    {
      LineIntersectionType type;
      Vector2 intersectionPoint;
      double lambdaA;
      double lambdaB;

      public LineIntersectionResult(LineIntersectionType type, Vector2 intersectionPoint, double lambdaA, double lambdaB)
      {
        this.type = type;
        this.intersectionPoint = intersectionPoint;
        this.lambdaA = lambdaA;
        this.lambdaB = lambdaB;
      }

      public LineIntersectionType Type
      {
        get { return type; }
      }

      /// <summary>
      /// Where the infinite lines meet; null for parallel lines.
      /// </summary>
      public Vector2 IntersectionPoint
      {
        get { return intersectionPoint; }
      }

      /// <summary>
      /// True unless the lines are parallel and apart: they meet in a point (see Type for where
      /// it lies) or lie on one line.
      /// </summary>
      public bool Hit
      {
        get { return type != LineIntersectionType.None; }
      }

      /// <summary>
      /// Parameter of the point on the first line (0 = its start, 1 = its end).
      /// </summary>
      public double LambdaA
      {
        get { return lambdaA; }
      }

      /// <summary>
      /// Parameter of the point on the second line.
      /// </summary>
      public double LambdaB
      {
        get { return lambdaB; }
      }
    }

    #endregion // LineIntersectionResult

    #region METHODS

    public static LineIntersectionResult IntersectionTwoLines(Line2 a, Line2 b)
    {
      return IntersectionTwoLines(a.p1, a.p2, b.p1, b.p2);
    }

    /// <summary>
    /// Intersects the lines a1-a2 and b1-b2 and tells where the point lies relative to the two
    /// segments (ends included within Poly2.EpsilonDist).
    /// </summary>
    public static LineIntersectionResult IntersectionTwoLines(Vector2 a1, Vector2 a2, Vector2 b1, Vector2 b2)
    {
      double dax = a2.x - a1.x, day = a2.y - a1.y;
      double dbx = b2.x - b1.x, dby = b2.y - b1.y;
      double la = Math.Sqrt(dax * dax + day * day);
      double lb = Math.Sqrt(dbx * dbx + dby * dby);
      double den = dax * dby - day * dbx;

      if (la <= 0.0 || lb <= 0.0 || Math.Abs(den) <= Util.Epsilon8 * la * lb)
      {
        double dist = la > 0.0 ? Vector2.DistancePointLine(b1, a1, a2) : Vector2.DistancePointLine(a1, b1, b2);
        LineIntersectionType t = dist <= Poly2.EpsilonDist ? LineIntersectionType.Collinear : LineIntersectionType.None;
        return new LineIntersectionResult(t, null, 0.0, 0.0);
      }

      double ex = b1.x - a1.x, ey = b1.y - a1.y;
      double lambdaA = (ex * dby - ey * dbx) / den;
      double lambdaB = (ex * day - ey * dax) / den;
      Vector2 p = new Vector2(a1.x + lambdaA * dax, a1.y + lambdaA * day);

      bool onA = lambdaA * la >= -Poly2.EpsilonDist && lambdaA * la <= la + Poly2.EpsilonDist;
      bool onB = lambdaB * lb >= -Poly2.EpsilonDist && lambdaB * lb <= lb + Poly2.EpsilonDist;

      LineIntersectionType type;
      if (onA && onB)
        type = LineIntersectionType.InsideBoth;
      else if (onA)
        type = LineIntersectionType.InsideLine1;
      else if (onB)
        type = LineIntersectionType.InsideLine2;
      else
        type = LineIntersectionType.Outer;

      return new LineIntersectionResult(type, p, lambdaA, lambdaB);
    }

    /// <summary>
    /// Tells whether the outlines are apart or not: crossing outlines answer PolyInsidePoly as one lying inside
    /// the other does (the callers, the wall intersector's joins, tell only these two apart).
    /// </summary>
    public static PolyRelationType RelationTwoPolygons(Poly2 a, Poly2 b)
    {
      if (a == null || b == null || a.PointCount < 3 || b.PointCount < 3)
        return PolyRelationType.PolyOutPoly;
      if (!a.GetBBox().IntersectsBounds(b.GetBBox()))
        return PolyRelationType.PolyOutPoly;
      if (a.IsIntersecting(b))
        return PolyRelationType.PolyInsidePoly;
      if (b.IsPointInside(a.Points[0], true, true) || a.IsPointInside(b.Points[0], true, true))
        return PolyRelationType.PolyInsidePoly;
      return PolyRelationType.PolyOutPoly;
    }

    #endregion // METHODS
  }
}
