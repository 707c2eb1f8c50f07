using System;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// 2D rectangle given by its four corners (it may be turned). The position ctors take the
  /// left bottom (minimum) corner, the width along x and the height along y.
  /// </summary>
  [Serializable]
  public class Rect2 : ICloneable, ICopyable<Rect2>
  {
    #region FIELDS

    public Vector2 leftBottom;
    public Vector2 leftTop;
    public Vector2 rightTop;
    public Vector2 rightBottom;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Rect2(double x, double y, double width, double height)
    {
      leftBottom = new Vector2(x, y);
      leftTop = new Vector2(x, y + height);
      rightTop = new Vector2(x + width, y + height);
      rightBottom = new Vector2(x + width, y);
    }

    public Rect2(Vector2 leftBottom, double width, double height)
      : this(leftBottom.x, leftBottom.y, width, height)
    {
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Rect2(Rect2 rect)
    {
      if (rect == null)
        throw new BaseArgumentNullException("rect");
      leftBottom = new Vector2(rect.leftBottom);
      leftTop = new Vector2(rect.leftTop);
      rightTop = new Vector2(rect.rightTop);
      rightBottom = new Vector2(rect.rightBottom);
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public Vector2 RightBottom
    {
      get { return rightBottom; }
      set { rightBottom = value; }
    }

    public double X
    {
      get { return leftBottom.x; }
    }

    public double Y
    {
      get { return leftBottom.y; }
    }

    /// <summary>
    /// Length of the bottom side.
    /// </summary>
    public double Width
    {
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
      return new Rect2(this);
    }

    public void CopyValuesTo(Rect2 destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException("destination");
      destination.leftBottom.CopyValuesFrom(leftBottom);
      destination.leftTop.CopyValuesFrom(leftTop);
      destination.rightTop.CopyValuesFrom(rightTop);
      destination.rightBottom.CopyValuesFrom(rightBottom);
    }

    public void CopyValuesFrom(Rect2 source)
    {
      if (source == null)
        throw new BaseArgumentNullException("source");
      source.CopyValuesTo(this);
    }

    /// <summary>
    /// Closed polygon of copies of the corners, counter clockwise from the left bottom one.
    /// </summary>
    public Poly2 CreatePolygon()
    {
      Poly2 poly = new Poly2(4, true);
      poly.Points.Add(new Vector2(leftBottom));
      poly.Points.Add(new Vector2(rightBottom));
      poly.Points.Add(new Vector2(rightTop));
      poly.Points.Add(new Vector2(leftTop));
      return poly;
    }

    public void Translate(double dx, double dy)
    {
      leftBottom.Translate(dx, dy);
      leftTop.Translate(dx, dy);
      rightTop.Translate(dx, dy);
      rightBottom.Translate(dx, dy);
    }

    public void Rotate(Vector2 center, double angle)
    {
      leftBottom.Rotate(center, angle);
      leftTop.Rotate(center, angle);
      rightTop.Rotate(center, angle);
      rightBottom.Rotate(center, angle);
    }

    #endregion // METHODS
  }
}
