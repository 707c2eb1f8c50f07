using System;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// 3D polygon class: members its callers use besides the main file.
  /// </summary>
  public partial class Poly3
  {
    /// <summary>
    /// Empty polygon with room for pointCapacity points.
    /// </summary>
    public Poly3(int pointCapacity, bool closed)
    {
      this.points = new Torvolio.CyMath.Collections.Vector3List(pointCapacity);
      this.closed = closed;
    }

    /// <summary>
    /// Rectangle of width (x) and depth (y) around zero at z = 0, counter clockwise.
    /// </summary>
    public static Poly3 CreateShapeRectangular(double width, double depth)
    {
      return CreateShapeRectangular(width, depth, 0.0);
    }

    /// <summary>
    /// Rectangle between the corners min and max (x and y) at the height of min, counter clockwise.
    /// </summary>
    public static Poly3 CreateShapeRectangular(Vector3 min, Vector3 max)
    {
      Poly3 shape = new Poly3(4, true);
      shape.Points.Add(new Vector3(min.x, min.y, min.z));
      shape.Points.Add(new Vector3(max.x, min.y, min.z));
      shape.Points.Add(new Vector3(max.x, max.y, min.z));
      shape.Points.Add(new Vector3(min.x, max.y, min.z));
      return shape;
    }

    /// <summary>
    /// The first point (null for an empty polygon).
    /// </summary>
    public Vector3 FirstPoint
    {
      get { return points.Count > 0 ? points[0] : null; }
    }

    /// <summary>
    /// The last point (null for an empty polygon).
    /// </summary>
    public Vector3 LastPoint
    {
      get { return points.Count > 0 ? points[points.Count - 1] : null; }
    }

    /// <summary>
    /// Copies the values of the source, which is a Poly3.
    /// </summary>
    public void CopyValuesFrom(IGeo3D source)
    {
      this.CopyValuesFrom((Poly3)source);
    }

    /// <summary>
    /// True when some point of this polygon is also a point of the other (near equal when
    /// compareNearEqual is set).
    /// </summary>
    public bool AnyPointsEqual(Poly3 poly, bool compareNearEqual)
    {
      foreach (Vector3 p in this.points)
      {
        if (poly.IsPointOfPoly(p, compareNearEqual))
          return true;
      }
      return false;
    }

    /// <summary>
    /// Mirrors every point in plan at the axis (see Vector3.Mirror(Line3)); z stays. The winding
    /// turns over; callers that need the old one call Revert afterwards.
    /// </summary>
    public void Mirror(Line3 axis)
    {
      foreach (Vector3 v in this.points)
        v.Mirror(axis);
    }
  }
}
