using System;

using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Result of intersecting two lines (or a line and a plane). LambdaA and LambdaB are the
  /// parameters of the intersection along the first and the second line (0 at p1, 1 at p2).
  /// </summary>
  public class IntersectionResult
  {
    #region FIELDS

    bool isIntersecting;
    double lambdaA;
    double lambdaB;
    Vector2 intersection2;
    Vector3 intersection3;
    Line3 intersectionLine;
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// No intersection.
    /// </summary>
    public IntersectionResult()
    {
    }

    /// <summary>
    /// 2D intersection point.
    /// </summary>
    public IntersectionResult(Vector2 point, double lambdaA, double lambdaB)
    {
      this.isIntersecting = point != null;
      this.intersection2 = point;
      this.lambdaA = lambdaA;
      this.lambdaB = lambdaB;
    }

    /// <summary>
    /// 3D intersection point.
    /// </summary>
    public IntersectionResult(Vector3 point, double lambdaA, double lambdaB)
    {
      this.isIntersecting = point != null;
      this.intersection3 = point;
      this.lambdaA = lambdaA;
      this.lambdaB = lambdaB;
    }

    /// <summary>
    /// Intersection line (of two planes).
    /// </summary>
    public IntersectionResult(Line3 line)
    {
      this.isIntersecting = line != null;
      this.intersectionLine = line;
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public bool IsIntersecting
    {
      get { return isIntersecting; }
    }

    public double LambdaA
    {
      get { return lambdaA; }
    }

    public double LambdaB
    {
      get { return lambdaB; }
    }

    /// <summary>
    /// True when there is an intersection point and it lies on both segments (ends included).
    /// </summary>
    public bool IsIntersectingAndOnBothElements
    {
      get
      {
        return isIntersecting && intersectionLine == null
          && lambdaA >= -Util.Epsilon && lambdaA <= 1.0 + Util.Epsilon
          && lambdaB >= -Util.Epsilon && lambdaB <= 1.0 + Util.Epsilon;
      }
    }

    /// <summary>
    /// 2D intersection point, null when there is none (or the result is 3D).
    /// </summary>
    public Vector2 Intersection2
    {
      get { return intersection2; }
    }

    /// <summary>
    /// 3D intersection point, null when there is none (or the result is 2D).
    /// </summary>
    public Vector3 Intersection3
    {
      get { return intersection3; }
    }

    /// <summary>
    /// Parameter of the point along the first line or ray (LambdaA).
    /// </summary>
    public double Distance
    {
      get { return lambdaA; }
    }

    /// <summary>
    /// Object the caller ties to the result (e.g. the polygon that was hit).
    /// </summary>
    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    /// <summary>
    /// Intersection line of two planes, null otherwise.
    /// </summary>
    public Line3 IntersectionLine
    {
      get { return intersectionLine; }
    }

    #endregion // PROPERTIES
  }
}
