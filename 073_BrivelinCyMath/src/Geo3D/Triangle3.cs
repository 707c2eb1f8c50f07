using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// 3D triangle p1, p2, p3; its normal follows the right hand rule.
  /// </summary>
  [Serializable]
  public class Triangle3 : IGeo3D, ICloneable, ISerializable, ICopyable<Triangle3>
  {
    #region FIELDS

    public Vector3 p1;
    public Vector3 p2;
    public Vector3 p3;

    [NonSerialized]
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Triangle3()
    {
      p1 = new Vector3();
      p2 = new Vector3();
      p3 = new Vector3();
    }

    /// <summary>
    /// Triangle of copies of the given points.
    /// </summary>
    public Triangle3(Vector3 p1, Vector3 p2, Vector3 p3)
    {
      this.p1 = new Vector3(p1);
      this.p2 = new Vector3(p2);
      this.p3 = new Vector3(p3);
    }

    public Triangle3(Triangle3 triangle)
      : this(triangle.p1, triangle.p2, triangle.p3)
    {
    }

    /// <summary>
    /// Triangle of copies of the polygon's first three points.
    /// </summary>
    public Triangle3(Poly3 poly)
      : this(poly.Points[0], poly.Points[1], poly.Points[2])
    {
    }

    protected Triangle3(SerializationInfo info, StreamingContext context)
    {
      p1 = (Vector3)info.GetValue("p1", typeof(Vector3));
      p2 = (Vector3)info.GetValue("p2", typeof(Vector3));
      p3 = (Vector3)info.GetValue("p3", typeof(Vector3));
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// Unit normal (p2 - p1) x (p3 - p1).
    /// </summary>
    public Vector3 Normal
    {
      get { return Vector3.Normalize((p2 - p1).CrossProduct(p3 - p1)); }
    }

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    public double Area
    {
      get { return 0.5 * (p2 - p1).CrossProduct(p3 - p1).Length; }
    }

    /// <summary>
    /// Length of the base p1 - p2.
    /// </summary>
    public double Width
    {
      get { return p1.GetDistanceTo(p2); }
    }

    /// <summary>
    /// Distance of p3 from the line through the base p1 - p2.
    /// </summary>
    public double Height
    {
      get
      {
        double width = Width;
        if (width == 0.0)
          return p1.GetDistanceTo(p3);
        return (p2 - p1).CrossProduct(p3 - p1).Length / width;
      }
    }

    #endregion // PROPERTIES

    #region METHODS

    /// <summary>
    /// Scales the triangle about the middle of its base to the given base length (the shape is
    /// kept, so the height changes in proportion).
    /// </summary>
    public void SetWidth(double width)
    {
      double current = Width;
      if (current > 0.0)
        ScaleAtBaseMiddle(width / current);
    }

    /// <summary>
    /// Scales the triangle about the middle of its base to the given height (the shape is kept,
    /// so the base length changes in proportion).
    /// </summary>
    public void SetHeight(double height)
    {
      double current = Height;
      if (current > 0.0)
        ScaleAtBaseMiddle(height / current);
    }

    private void ScaleAtBaseMiddle(double factor)
    {
      Vector3 middle = p1.MidPoint(p2);
      p1 = middle + (p1 - middle) * factor;
      p2 = middle + (p2 - middle) * factor;
      p3 = middle + (p3 - middle) * factor;
    }

    public virtual object Clone()
    {
      return new Triangle3(this);
    }

    public void CopyValuesTo(Triangle3 destination)
    {
      p1.CopyValuesTo(destination.p1);
      p2.CopyValuesTo(destination.p2);
      p3.CopyValuesTo(destination.p3);
    }

    public void CopyValuesFrom(Triangle3 source)
    {
      source.CopyValuesTo(this);
    }

    public void CopyValuesFrom(IGeo3D source)
    {
      this.CopyValuesFrom((Triangle3)source);
    }

    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("p1", p1);
      info.AddValue("p2", p2);
      info.AddValue("p3", p3);
    }

    public BBox3 GetBBox()
    {
      BBox3 box = new BBox3();
      box.AddPoint(p1);
      box.AddPoint(p2);
      box.AddPoint(p3);
      return box;
    }

    public void Transform(Matrix4 matrix)
    {
      p1.Transform(matrix);
      p2.Transform(matrix);
      p3.Transform(matrix);
    }

    /// <summary>
    /// Corner with a right angle: 1 for p1, 2 for p2, 3 for p3, 0 when there is none.
    /// </summary>
    public int GetRightAnglePointIndex()
    {
      if (Util.NearZero(Vector3.Normalize(p2 - p1).DotProduct(Vector3.Normalize(p3 - p1))))
        return 1;
      if (Util.NearZero(Vector3.Normalize(p1 - p2).DotProduct(Vector3.Normalize(p3 - p2))))
        return 2;
      if (Util.NearZero(Vector3.Normalize(p1 - p3).DotProduct(Vector3.Normalize(p2 - p3))))
        return 3;
      return 0;
    }

    public Plane GetPlane()
    {
      return new Plane(p1, p2, p3);
    }

    /// <summary>
    /// Closed polygon of copies of the three corners.
    /// </summary>
    public Poly3 CreatePolygon()
    {
      Poly3 poly = new Poly3();
      poly.Points.Add(new Vector3(p1));
      poly.Points.Add(new Vector3(p2));
      poly.Points.Add(new Vector3(p3));
      poly.Closed = true;
      return poly;
    }

    #endregion // METHODS
  }
}
