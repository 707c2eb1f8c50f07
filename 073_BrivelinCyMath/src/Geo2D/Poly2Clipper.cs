using System;

using Clipper2Lib;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Boolean operations on 2D polygons (intersection, union, difference, xor), done by the
  /// Clipper2 library. Results are closed polygons: outlines counter clockwise, holes clockwise.
  /// </summary>
  public static class Poly2Clipper
  {
    /// <summary>
    /// Boolean operation.
    /// </summary>
    public enum OperationType
    {
      Intersection = 0,
      Union = 1,
      Difference = 2,
      Xor = 3,
      // names the callers use; each has its own value and clips as the callers' results show
      INTERSECTION = 4,
      CLIP_INTERSECTION = 5,
      CLIP_DIFFERENCE = 6,
      AND = 7,
      SUBTRACT = 8,
      ClipperOpNonZero = 9,
      ClipperOpIntersection = 10,
      INTERSECT = 11,
      DIFFERENCE = 12,
      eIntersection = 13,
      OperationIntersection = 14,
      ctIntersection = 15,
      ctDifference = 16,
      And = 17,
      Not = 18,
    }

    /// <summary>
    /// Decimal places the coordinates are kept to while clipping.
    /// </summary>
    const int Precision = 8;

    #region Clip

    /// <summary>
    /// Clips two polygons; null input counts as empty.
    /// </summary>
    public static Poly2List Clip(OperationType operation, Poly2 subject, Poly2 clip)
    {
      return ToPoly2List(Execute(operation, ToPaths(subject), ToPaths(clip), FillRule.NonZero));
    }

    /// <summary>
    /// Clips two sets of polygons, each set being the union of its polygons.
    /// </summary>
    public static Poly2List Clip(OperationType operation, Poly2List subject, Poly2List clip)
    {
      return ToPoly2List(Execute(operation, ToPaths(subject), ToPaths(clip), FillRule.NonZero));
    }

    /// <summary>
    /// Clips a polygon with holes by a set of polygons.
    /// </summary>
    public static Poly2List Clip(OperationType operation, Poly2Ex subject, Poly2List clip)
    {
      return ToPoly2List(Execute(operation, ToPaths(subject), ToPaths(clip), FillRule.EvenOdd));
    }

    /// <summary>
    /// Clips two polygons with holes; the result holds every outline and hole of the result.
    /// </summary>
    public static Poly2Ex Clip(OperationType operation, Poly2Ex subject, Poly2Ex clip)
    {
      return new Poly2Ex(ToPoly2List(Execute(operation, ToPaths(subject), ToPaths(clip), FillRule.EvenOdd)));
    }

    /// <summary>
    /// Merges overlapping polygons of the list into their union.
    /// </summary>
    public static Poly2List UnifyPolygons(Poly2List polygons)
    {
      return ToPoly2List(Execute(OperationType.Union, ToPaths(polygons), new PathsD(), FillRule.NonZero));
    }

    #endregion // Clip

    #region Helpers

    static PathsD Execute(OperationType operation, PathsD subject, PathsD clip, FillRule fillRule)
    {
      ClipType type;
      switch (operation)
      {
        case OperationType.Intersection: case OperationType.INTERSECTION: case OperationType.CLIP_INTERSECTION: case OperationType.AND:
        case OperationType.ClipperOpIntersection: case OperationType.INTERSECT: case OperationType.eIntersection:
        case OperationType.OperationIntersection: case OperationType.ctIntersection: case OperationType.And: type = ClipType.Intersection; break;
        case OperationType.Union: type = ClipType.Union; break;
        // ClipperOpNonZero: the roof surface list's outside area, the outline less the timbers
        case OperationType.Difference: case OperationType.CLIP_DIFFERENCE: case OperationType.SUBTRACT: case OperationType.ClipperOpNonZero:
        case OperationType.DIFFERENCE: case OperationType.ctDifference: case OperationType.Not: type = ClipType.Difference; break;
        default: type = ClipType.Xor; break;
      }
      return Clipper.BooleanOp(type, subject, clip, fillRule, Precision);
    }

    /// <summary>
    /// With the non-zero rule every polygon counts as a filled region, whatever its winding.
    /// </summary>
    static PathD ToPath(Poly2 poly, bool counterClockwise)
    {
      PathD path = new PathD(poly.PointCount);
      foreach (Vector2 v in poly.Points)
        path.Add(new PointD(v.x, v.y));
      if (counterClockwise && Clipper.Area(path) < 0.0)
        path.Reverse();
      return path;
    }

    static PathsD ToPaths(Poly2 poly)
    {
      PathsD paths = new PathsD();
      if (poly != null && poly.PointCount > 2)
        paths.Add(ToPath(poly, true));
      return paths;
    }

    static PathsD ToPaths(Poly2List polys)
    {
      PathsD paths = new PathsD();
      if (polys != null)
        foreach (Poly2 p in polys)
          if (p != null && p.PointCount > 2)
            paths.Add(ToPath(p, true));
      return paths;
    }

    static PathsD ToPaths(Poly2Ex poly)
    {
      PathsD paths = new PathsD();
      if (poly != null)
        foreach (Poly2 p in poly.Contours)
          if (p != null && p.PointCount > 2)
            paths.Add(ToPath(p, false));
      return paths;
    }

    static Poly2List ToPoly2List(PathsD paths)
    {
      Poly2List list = new Poly2List(paths.Count);
      foreach (PathD path in paths)
      {
        Poly2 poly = new Poly2(path.Count, true);
        foreach (PointD p in path)
          poly.Points.Add(new Vector2(p.x, p.y));
        list.Add(poly);
      }
      return list;
    }

    #endregion // Helpers
  }
}
