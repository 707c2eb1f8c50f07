using System;
using System.Globalization;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Axis aligned 2D bounding box. A new box is empty (min above max) until points are added.
  /// </summary>
  [Serializable]
  public class BBox2 : ICloneable, ISerializable, ICopyable<BBox2>
  {
    #region FIELDS

    public Vector2 min;
    public Vector2 max;

    [NonSerialized]
    private object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// Empty box.
    /// </summary>
    public BBox2()
    {
      this.min = new Vector2(double.MaxValue, double.MaxValue);
      this.max = new Vector2(-double.MaxValue, -double.MaxValue);
    }

    /// <summary>
    /// Box around the two corner points (in any order).
    /// </summary>
    public BBox2(Vector2 p1, Vector2 p2)
      : this()
    {
      AddPoint(p1);
      AddPoint(p2);
    }

    public BBox2(double minX, double minY, double maxX, double maxY)
      : this()
    {
      AddPoint(minX, minY);
      AddPoint(maxX, maxY);
    }

    public BBox2(BBox2 box)
    {
      this.min = new Vector2(box.min);
      this.max = new Vector2(box.max);
    }

    protected BBox2(SerializationInfo info, StreamingContext context)
    {
      this.min = (Vector2)info.GetValue("min", typeof(Vector2));
      this.max = (Vector2)info.GetValue("max", typeof(Vector2));
    }

    #endregion // CONSTRUCTORS

    [Flags]
    public enum UserValidationFlags
    {
      None = 0x0,
      AllowUserCorrectionOnlyMinMax = 0x1,
    }

    /// <summary>
    /// False (and the user told, if asked) for an empty box or one without width or height; with
    /// AllowUserCorrectionOnlyMinMax, swapped minimum and maximum coordinates are put in order first.
    /// </summary>
    public bool UserValidation(UserValidationFlags flags, bool showUserMessage)
    {
      if ((flags & UserValidationFlags.AllowUserCorrectionOnlyMinMax) != 0)
      {
        if (min.x > max.x) { double x = min.x; min.x = max.x; max.x = x; }
        if (min.y > max.y) { double y = min.y; min.y = max.y; max.y = y; }
      }
      if (IsEmpty || Util.NearZero(Width) || Util.NearZero(Height))
      {
        if (showUserMessage)
        {
          System.Windows.Forms.MessageBox.Show(null, ResourceHelper.GetString("UserMessage.ZeroPolyPointsDetected"),
            ResourceHelper.GetString("UserMessage.TimeOut"), System.Windows.Forms.MessageBoxButtons.OK,
            System.Windows.Forms.MessageBoxIcon.Hand);
        }
        return false;
      }
      return true;
    }

    #region PROPERTIES

    /// <summary>
    /// True until a point was added.
    /// </summary>
    public bool IsEmpty
    {
      get { return min.x > max.x || min.y > max.y; }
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
    public double Height
    {
      get { return IsEmpty ? 0.0 : max.y - min.y; }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new BBox2(this);
    }

    public void CopyValuesTo(BBox2 destination)
    {
      min.CopyValuesTo(destination.min);
      max.CopyValuesTo(destination.max);
    }

    public void CopyValuesFrom(BBox2 source)
    {
      source.CopyValuesTo(this);
    }

    /// <summary>
    /// Any object the owner keeps with the box (neither copied nor saved).
    /// </summary>
    public object Tag
    {
      get { return tag; }
      set { tag = value; }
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
      min.Set(double.MaxValue, double.MaxValue);
      max.Set(-double.MaxValue, -double.MaxValue);
    }

    public void AddPoint(double x, double y)
    {
      if (x < min.x) min.x = x;
      if (y < min.y) min.y = y;
      if (x > max.x) max.x = x;
      if (y > max.y) max.y = y;
    }

    /// <summary>
    /// Grows the box to hold the point.
    /// </summary>
    public void AddPoint(Vector2 point)
    {
      AddPoint(point.x, point.y);
    }

    /// <summary>
    /// Grows the box to hold the other box (union); an empty box adds nothing.
    /// </summary>
    public void AddBounds(BBox2 box)
    {
      if (box == null || box.IsEmpty)
        return;
      AddPoint(box.min);
      AddPoint(box.max);
    }

    /// <summary>
    /// Grows the box to hold the xy extent of the 3D box.
    /// </summary>
    public void AddBounds(Torvolio.CyMath.Geo3D.BBox3 box)
    {
      if (box == null || box.IsEmpty)
        return;
      AddPoint(box.min.x, box.min.y);
      AddPoint(box.max.x, box.max.y);
    }

    public Vector2 GetCenter()
    {
      return new Vector2(0.5 * (min.x + max.x), 0.5 * (min.y + max.y));
    }

    /// <summary>
    /// True when the point lies inside or on the border.
    /// </summary>
    public bool ContainsPoint(Vector2 point)
    {
      return point.x >= min.x && point.x <= max.x && point.y >= min.y && point.y <= max.y;
    }

    /// <summary>
    /// True when the two boxes overlap or touch.
    /// </summary>
    public bool IntersectsBounds(BBox2 box)
    {
      if (IsEmpty || box.IsEmpty)
        return false;
      return box.min.x <= max.x && box.max.x >= min.x && box.min.y <= max.y && box.max.y >= min.y;
    }

    /// <summary>
    /// Grows (or shrinks, for a negative value) the box on every side.
    /// </summary>
    public void Inflate(double d)
    {
      min.Translate(-d, -d);
      max.Translate(d, d);
    }

    /// <summary>
    /// Scales the box about the origin, by factor.x along x and factor.y along y.
    /// </summary>
    public void Scale(Vector2 factor)
    {
      min.x *= factor.x;
      min.y *= factor.y;
      max.x *= factor.x;
      max.y *= factor.y;
    }

    public void Translate(double dx, double dy)
    {
      min.Translate(dx, dy);
      max.Translate(dx, dy);
    }

    /// <summary>
    /// True when the boxes overlap or touch.
    /// </summary>
    public bool Intersect(BBox2 box)
    {
      return this.IntersectsBounds(box);
    }

    /// <summary>
    /// True when this box lies completely inside the other (borders included).
    /// </summary>
    public bool IsInside(BBox2 box)
    {
      if (IsEmpty || box == null || box.IsEmpty)
        return false;
      return box.ContainsPoint(min) && box.ContainsPoint(max);
    }

    /// <summary>
    /// Closed rectangle polygon of the box.
    /// </summary>
    public Poly2 CreatePolygon()
    {
      return new Poly2(this);
    }

    /// <summary>
    /// Box around the transformed corners.
    /// </summary>
    public void Transform(Matrix4 matrix)
    {
      if (IsEmpty)
        return;
      Vector2[] corners = { new Vector2(min.x, min.y), new Vector2(max.x, min.y), new Vector2(max.x, max.y), new Vector2(min.x, max.y) };
      Reset();
      foreach (Vector2 c in corners)
      {
        c.Transform(matrix);
        AddPoint(c);
      }
    }

    public void Translate(Vector2 offset)
    {
      this.Translate(offset.x, offset.y);
    }

    public override string ToString()
    {
      return string.Format(CultureInfo.InvariantCulture, "BBox2 {0} - {1}", min, max);
    }

    #endregion // METHODS
  }
}
