using System;
using System.Globalization;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// Axis aligned 3D bounding box. A new box is empty (min above max) until points are added.
  /// </summary>
  [Serializable]
  public class BBox3 : ICloneable, ISerializable, ICopyable<BBox3>
  {
    #region FIELDS

    public Vector3 min;
    public Vector3 max;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// Empty box.
    /// </summary>
    public BBox3()
    {
      this.min = new Vector3(double.MaxValue, double.MaxValue, double.MaxValue);
      this.max = new Vector3(-double.MaxValue, -double.MaxValue, -double.MaxValue);
    }

    /// <summary>
    /// Box around the two corner points (in any order).
    /// </summary>
    public BBox3(Vector3 p1, Vector3 p2)
      : this()
    {
      AddPoint(p1);
      AddPoint(p2);
    }

    public BBox3(double minX, double minY, double minZ, double maxX, double maxY, double maxZ)
      : this()
    {
      AddPoint(minX, minY, minZ);
      AddPoint(maxX, maxY, maxZ);
    }

    public BBox3(BBox3 box)
    {
      this.min = new Vector3(box.min);
      this.max = new Vector3(box.max);
    }

    protected BBox3(SerializationInfo info, StreamingContext context)
    {
      this.min = (Vector3)info.GetValue("min", typeof(Vector3));
      this.max = (Vector3)info.GetValue("max", typeof(Vector3));
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// True until a point was added.
    /// </summary>
    public bool IsEmpty
    {
      get { return min.x > max.x || min.y > max.y || min.z > max.z; }
    }

    /// <summary>
    /// Extent in x (0 for an empty box).
    /// </summary>
    public double Width
    {
      get { return IsEmpty ? 0.0 : max.x - min.x; }
    }

    /// <summary>
    /// Extent in y (0 for an empty box).
    /// </summary>
    public double Depth
    {
      get { return IsEmpty ? 0.0 : max.y - min.y; }
    }

    /// <summary>
    /// Extent in z (0 for an empty box).
    /// </summary>
    public double Height
    {
      get { return IsEmpty ? 0.0 : max.z - min.z; }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new BBox3(this);
    }

    public void CopyValuesTo(BBox3 destination)
    {
      min.CopyValuesTo(destination.min);
      max.CopyValuesTo(destination.max);
    }

    public void CopyValuesFrom(BBox3 source)
    {
      source.CopyValuesTo(this);
    }

    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("min", min);
      info.AddValue("max", max);
    }

    /// <summary>
    /// Makes the box empty again.
    /// </summary>
    public void Reset()
    {
      min.Set(double.MaxValue, double.MaxValue, double.MaxValue);
      max.Set(-double.MaxValue, -double.MaxValue, -double.MaxValue);
    }

    public void AddPoint(double x, double y, double z)
    {
      if (x < min.x) min.x = x;
      if (y < min.y) min.y = y;
      if (z < min.z) min.z = z;
      if (x > max.x) max.x = x;
      if (y > max.y) max.y = y;
      if (z > max.z) max.z = z;
    }

    /// <summary>
    /// Grows the box to hold the point.
    /// </summary>
    public void AddPoint(Vector3 point)
    {
      AddPoint(point.x, point.y, point.z);
    }

    /// <summary>
    /// Grows the box to hold the other box (union); an empty box adds nothing.
    /// </summary>
    public void AddBounds(BBox3 box)
    {
      if (box == null || box.IsEmpty)
        return;
      AddPoint(box.min);
      AddPoint(box.max);
    }

    public Vector3 GetCenter()
    {
      return new Vector3(0.5 * (min.x + max.x), 0.5 * (min.y + max.y), 0.5 * (min.z + max.z));
    }

    /// <summary>
    /// True when the point lies inside or on the border.
    /// </summary>
    public bool ContainsPoint(Vector3 point)
    {
      return point.x >= min.x && point.x <= max.x && point.y >= min.y && point.y <= max.y
        && point.z >= min.z && point.z <= max.z;
    }

    /// <summary>
    /// True when the two boxes overlap or touch.
    /// </summary>
    public bool IntersectsBounds(BBox3 box)
    {
      if (IsEmpty || box.IsEmpty)
        return false;
      return box.min.x <= max.x && box.max.x >= min.x && box.min.y <= max.y && box.max.y >= min.y
        && box.min.z <= max.z && box.max.z >= min.z;
    }

    /// <summary>
    /// Grows (or shrinks, for a negative value) the box on every side.
    /// </summary>
    public void Inflate(double d)
    {
      min.Translate(-d, -d, -d);
      max.Translate(d, d, d);
    }

    public void Translate(double dx, double dy, double dz)
    {
      min.Translate(dx, dy, dz);
      max.Translate(dx, dy, dz);
    }

    /// <summary>
    /// Rotates the box by angle around the axis through center; the box becomes the axis aligned
    /// box of its eight rotated corners. An empty box stays empty.
    /// </summary>
    public void Rotate(Vector3 center, Vector3 axis, double angle)
    {
      if (min.x > max.x || min.y > max.y || min.z > max.z)
        return;
      Vector3[] corners = new Vector3[8];
      for (int i = 0; i < 8; i++)
      {
        corners[i] = new Vector3((i & 1) == 0 ? min.x : max.x, (i & 2) == 0 ? min.y : max.y, (i & 4) == 0 ? min.z : max.z);
        corners[i].Rotate(center, axis, angle);
      }
      Reset();
      foreach (Vector3 corner in corners)
        AddPoint(corner);
    }

    /// <summary>
    /// Transforms the box by the matrix; the box becomes the axis aligned box of its eight
    /// transformed corners. An empty box stays empty.
    /// </summary>
    public void Transform(Matrix4 matrix)
    {
      if (min.x > max.x || min.y > max.y || min.z > max.z)
        return;
      Vector3[] corners = new Vector3[8];
      for (int i = 0; i < 8; i++)
      {
        corners[i] = new Vector3((i & 1) == 0 ? min.x : max.x, (i & 2) == 0 ? min.y : max.y, (i & 4) == 0 ? min.z : max.z);
        corners[i].Transform(matrix);
      }
      Reset();
      foreach (Vector3 corner in corners)
        AddPoint(corner);
    }

    /// <summary>
    /// Free user data; not copied and not serialized.
    /// </summary>
    public object Tag { get; set; }

    public override string ToString()
    {
      return string.Format(CultureInfo.InvariantCulture, "BBox3 {0} - {1}", min, max);
    }

    #endregion // METHODS
  }
}
