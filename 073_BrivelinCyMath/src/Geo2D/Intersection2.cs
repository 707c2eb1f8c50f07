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
      // IntersectionTwoLines answers every caller with one of the outcomes above; the callers test it under names of
      // their own, each its own member here. LineIntersectionKind tells which names an outcome answers.
      Parallel = 6,
      NoIntersection = 7,
      LinesCollinear = 8,
      Intersection = 9,
      Intersect = 10,
      LineIntersection = 11,
      Normal = 12,
      LinesIntersectAtOnePoint = 13,
      OverLap = 14,
      BarallelLineIntersection = 15,
      Point = 16,
      LinesIntersect = 17,
      LinesIntersectInfinitelyReversed = 18,
      LinesAreEqual = 19,
      Cross = 20,
      InsidePoint = 21,
      direct = 22,
      AsSegment = 23,
      WeakIntersect = 24,
      SegmentIntersection = 25,
      PointTouching = 26,
      Overlap = 27,
      LinesIntersectInfinitely = 28,
      OneIntersect = 29,
      PointOnOne = 30,
      ParallelsInside = 31,
      AreIntersecting = 32,
      Overlay = 33,
      IntersectionPoint = 34,
      NoneParallel = 35,
    }

    /// <summary>
    /// How two polygons lie to each other.
    /// </summary>
    public enum PolyRelationType
    {
      /// <summary>Apart, neither overlapping nor inside each other.</summary>
      // 0: 060 Wall/WallIntersector.WallPairsAndChains.cs:886-898, "Polygons with no relation give None", tests
      // RelationTwoPolygons(..) == default(Intersection2.PolyRelationType).
      None = 0,
      /// <summary>Not apart: one polygon lies inside the other or their outlines cross.</summary>
      PolyInsidePoly = 1,
      // RelationTwoPolygons answers apart outlines to every caller with one value: PolyOutPoly to
      // WallIntersector.cs:78, None to WallIntersector.OverlapsAndSegmentLinks.cs:982, NonOverLap to WallIntersector.ConvexPolygonsAndLocation.cs:309.
      PolyOutPoly = None,
      NonOverLap = None,
    }

    #endregion // ENUMS

    /// <summary>
    /// The outcome of IntersectionTwoLines as its callers test it: equal to each name that describes the outcome.
    /// </summary>
    public struct LineIntersectionKind
    {
      readonly LineIntersectionType outcome;
      readonly bool atEnd;

      public LineIntersectionKind(LineIntersectionType outcome, bool atEnd)
      {
        this.outcome = outcome;
        this.atEnd = atEnd;
      }

      /// <summary>
      /// True when the outcome answers to the name the caller tests (what the callers' comments in 060
      /// Wall/WallIntersector*.cs and BaseWall*.cs say they take).
      /// </summary>
      public bool Is(LineIntersectionType name)
      {
        switch (name)
        {
          case LineIntersectionType.Parallel:
          case LineIntersectionType.NoIntersection:
          case LineIntersectionType.BarallelLineIntersection:
            return outcome == LineIntersectionType.None;
          case LineIntersectionType.LinesCollinear:
          case LineIntersectionType.OverLap:
          case LineIntersectionType.Overlap:
          case LineIntersectionType.Overlay:
          case LineIntersectionType.LinesAreEqual:
          case LineIntersectionType.ParallelsInside:
            return outcome == LineIntersectionType.Collinear;
          case LineIntersectionType.Intersection:
          case LineIntersectionType.Intersect:
          case LineIntersectionType.LineIntersection:
          case LineIntersectionType.Normal:
          case LineIntersectionType.LinesIntersectAtOnePoint:
          case LineIntersectionType.InsidePoint:
          case LineIntersectionType.Cross:
          case LineIntersectionType.direct:
          case LineIntersectionType.AsSegment:
          case LineIntersectionType.WeakIntersect:
          case LineIntersectionType.SegmentIntersection:
          case LineIntersectionType.AreIntersecting:
            return outcome == LineIntersectionType.InsideBoth;
          case LineIntersectionType.PointTouching:
            // On both segments, at an end of one.
            return outcome == LineIntersectionType.InsideBoth && atEnd;
          case LineIntersectionType.PointOnOne:
            // On one of the segments, not only on the extended lines (WallIntersector.SegmentSplitsAndSideClearing.cs).
            return outcome == LineIntersectionType.InsideBoth || outcome == LineIntersectionType.InsideLine1 ||
                   outcome == LineIntersectionType.InsideLine2;
          case LineIntersectionType.Point:
          case LineIntersectionType.OneIntersect:
          case LineIntersectionType.IntersectionPoint:
          case LineIntersectionType.LinesIntersect:
          case LineIntersectionType.NoneParallel:
            // A single crossing point of the full lines, neither parallel nor on one line (WallIntersector.CornerAndEdgeJoins.cs,
            // .cs, .8.cs, "not parallel" in .4.cs; .7.cs moves a segment's end out to it).
            return outcome != LineIntersectionType.None && outcome != LineIntersectionType.Collinear;
          case LineIntersectionType.LinesIntersectInfinitely:
          case LineIntersectionType.LinesIntersectInfinitelyReversed:
            return outcome == LineIntersectionType.Outer;
          default:
            return outcome == name;
        }
      }

      public static bool operator ==(LineIntersectionKind kind, LineIntersectionType name)
      {
        return kind.Is(name);
      }

      public static bool operator !=(LineIntersectionKind kind, LineIntersectionType name)
      {
        return !kind.Is(name);
      }

      public static implicit operator LineIntersectionType(LineIntersectionKind kind)
      {
        return kind.outcome;
      }

      public override bool Equals(object obj)
      {
        return obj is LineIntersectionKind && ((LineIntersectionKind)obj).outcome == outcome;
      }

      public override int GetHashCode()
      {
        return outcome.GetHashCode();
      }

      public override string ToString()
      {
        return outcome.ToString();
      }
    }

    #region LineIntersectionResult

    /// <summary>
    /// Result of IntersectionTwoLines.
    /// </summary>
    public class LineIntersectionResult
    {
      LineIntersectionType type;
      bool atEnd;
      Vector2 intersectionPoint;
      double lambdaA;
      double lambdaB;

      public LineIntersectionResult(LineIntersectionType type, Vector2 intersectionPoint, double lambdaA, double lambdaB,
        bool atEnd = false)
      {
        this.type = type;
        this.atEnd = atEnd;
        this.intersectionPoint = intersectionPoint;
        this.lambdaA = lambdaA;
        this.lambdaB = lambdaB;
      }

      public LineIntersectionKind Type
      {
        get { return new LineIntersectionKind(type, atEnd); }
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

      bool atEnd = Math.Abs(lambdaA) * la <= Poly2.EpsilonDist || Math.Abs(1.0 - lambdaA) * la <= Poly2.EpsilonDist ||
                   Math.Abs(lambdaB) * lb <= Poly2.EpsilonDist || Math.Abs(1.0 - lambdaB) * lb <= Poly2.EpsilonDist;
      return new LineIntersectionResult(type, p, lambdaA, lambdaB, atEnd);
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
