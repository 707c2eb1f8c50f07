/*
 * Holds a rectangle as four separate corner vectors rather than an origin and size. The position
 * constructors build an axis-aligned rectangle from its left bottom corner, and the other
 * constructors build new corner objects from another rectangle's corners. Transform and Translate
 * move the corners in place, while Width, Height and GetCenter are recomputed from the corners on
 * each call, so they follow any such change. The tag is not serialized and neither the copy
 * constructor nor CopyValuesTo carries it over.
 */
using System;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// 3D rectangle given by its four corners. The position ctors lay it into the horizontal
  /// plane at height z from the left bottom (minimum) corner, width along x and height along y.
  /// </summary>
  [Serializable]
  public class Rect3 : IGeo3D, ICloneable, ICopyable<Rect3>
  {
    #region FIELDS

    /// <summary>
    /// The corners are public and mutable, so other code can set them one by one; Poly3Ex.AddPiece
    /// builds a Rect3 and then overwrites its corners through CopyValuesFrom.
    /// </summary>
    public Vector3 leftBottom;
    public Vector3 leftTop;
    public Vector3 rightTop;
    public Vector3 rightBottom;

    [NonSerialized]
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// Example: (1, 2, 3, 4, 5) gives leftBottom (1,2,3), leftTop (1,7,3), rightTop (5,7,3) and
    /// rightBottom (5,2,3).
    /// </summary>
    public Rect3(double x, double y, double z, double width, double height)
    {
      leftBottom = new Vector3(x, y, z);
      leftTop = new Vector3(x, y + height, z);
      rightTop = new Vector3(x + width, y + height, z);
      rightBottom = new Vector3(x + width, y, z);
    }

    public Rect3(Vector3 leftBottom, double width, double height)
      : this(leftBottom.x, leftBottom.y, leftBottom.z, width, height)
    {
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Rect3(Rect3 rect)
    {
      if (rect == null)
        throw new BaseArgumentNullException("rect");
      // Each corner is built as a new Vector3 from the source corner, so the two rectangles hold
      // separate corner objects.
      leftBottom = new Vector3(rect.leftBottom);
      leftTop = new Vector3(rect.leftTop);
      rightTop = new Vector3(rect.rightTop);
      rightBottom = new Vector3(rect.rightBottom);
    }

    /// <summary>
    /// The 2D rectangle at z = 0.
    /// </summary>
    public Rect3(Torvolio.CyMath.Geo2D.Rect2 rect)
    {
      if (rect == null)
        throw new BaseArgumentNullException("rect");
      leftBottom = new Vector3(rect.leftBottom);
      leftTop = new Vector3(rect.leftTop);
      rightTop = new Vector3(rect.rightTop);
      rightBottom = new Vector3(rect.rightBottom);
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public Vector3 RightBottom
    {
      get { return rightBottom; }
      set { rightBottom = value; }
    }

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    /// <summary>
    /// Length of the bottom side.
    /// </summary>
    public double Width
    {
      // The distance between corners is never negative, so a width of -4 passed to the position
      // constructor still reads 4 here.
      get { return leftBottom.GetDistanceTo(rightBottom); }
    }

    /// <summary>
    /// Length of the left side.
    /// </summary>
    public double Height
    {
      get { return leftBottom.GetDistanceTo(leftTop); }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new Rect3(this);
    }

    public void CopyValuesTo(Rect3 destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException("destination");
      // Values are written into the destination's existing corner objects instead of replacing
      // them, so other holders of those objects see the new values; the destination's corners must
      // not be null.
      destination.leftBottom.CopyValuesFrom(leftBottom);
      destination.leftTop.CopyValuesFrom(leftTop);
      destination.rightTop.CopyValuesFrom(rightTop);
      destination.rightBottom.CopyValuesFrom(rightBottom);
    }

    public void CopyValuesFrom(Rect3 source)
    {
      if (source == null)
        throw new BaseArgumentNullException("source");
      source.CopyValuesTo(this);
    }

    public void CopyValuesFrom(IGeo3D source)
    {
      this.CopyValuesFrom((Rect3)source);
    }

    public Vector3 GetCenter()
    {
      // Midpoint of one diagonal; for the rectangle (1, 2, 3, 4, 5) this is (3, 4.5, 3).
      return Vector3.MidPoint(leftBottom, rightTop);
    }

    public BBox3 GetBBox()
    {
      BBox3 box = new BBox3();
      box.AddPoint(leftBottom);
      box.AddPoint(leftTop);
      box.AddPoint(rightTop);
      box.AddPoint(rightBottom);
      return box;
    }

    public void Transform(Matrix4 matrix)
    {
      leftBottom.Transform(matrix);
      leftTop.Transform(matrix);
      rightTop.Transform(matrix);
      rightBottom.Transform(matrix);
    }

    public void Translate(double dx, double dy)
    {
      // Leaves every z unchanged.
      this.Translate(dx, dy, 0.0);
    }

    public void Translate(double dx, double dy, double dz)
    {
      leftBottom.Translate(dx, dy, dz);
      leftTop.Translate(dx, dy, dz);
      rightTop.Translate(dx, dy, dz);
      rightBottom.Translate(dx, dy, dz);
    }

    /// <summary>
    /// Closed polygon of copies of the corners, from the left bottom one over the right bottom.
    /// </summary>
    public Poly3 CreatePolygon()
    {
      // With positive width and height from the position constructors, this order runs counter
      // clockwise seen from +z.
      Poly3 poly = new Poly3(4, true);
      poly.Points.Add(new Vector3(leftBottom));
      poly.Points.Add(new Vector3(rightBottom));
      poly.Points.Add(new Vector3(rightTop));
      poly.Points.Add(new Vector3(leftTop));
      return poly;
    }

    #endregion // METHODS
  }
}
