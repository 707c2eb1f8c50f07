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
    /// Rectangle with the diagonal corner1 - corner2 in the plane through corner1 with the given
    /// normal, counter clockwise about the normal. Its sides run along the plane's x axis, which
    /// is horizontal (x itself for a horizontal plane), and y = normal x x: the axes that
    /// Matrix4.RotationX(atan2(horizontal length of the normal, normal.z)) followed by
    /// Matrix4.RotationZ(atan2(normal.x, normal.y)) turn x and y into. Tag is the box of the
    /// rectangle in these plane axes (corner1 at the origin).
    /// </summary>
    public static Poly3 CreateShapeRectangular(Vector3 corner1, Vector3 corner2, Vector3 normal)
    {
      Vector3 n = new Vector3(normal);
      n.Normalize();
      double s = Math.Sqrt(n.x * n.x + n.y * n.y);
      Vector3 xAxis = s < 1e-12 ? new Vector3(1, 0, 0) : new Vector3(n.y / s, -n.x / s, 0);
      Vector3 yAxis = s < 1e-12 ? new Vector3(0, n.z, 0) : new Vector3(n.z * n.x / s, n.z * n.y / s, -s);
      Vector3 d = corner2 - corner1;
      double u = d.x * xAxis.x + d.y * xAxis.y + d.z * xAxis.z;
      double v = d.x * yAxis.x + d.y * yAxis.y + d.z * yAxis.z;
      double minU = Math.Min(0, u), maxU = Math.Max(0, u), minV = Math.Min(0, v), maxV = Math.Max(0, v);
      Poly3 shape = new Poly3(4, true);
      shape.Points.Add(corner1 + minU * xAxis + minV * yAxis);
      shape.Points.Add(corner1 + maxU * xAxis + minV * yAxis);
      shape.Points.Add(corner1 + maxU * xAxis + maxV * yAxis);
      shape.Points.Add(corner1 + minU * xAxis + maxV * yAxis);
      shape.Tag = new BBox3(minU, minV, 0, maxU, maxV, 0);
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
