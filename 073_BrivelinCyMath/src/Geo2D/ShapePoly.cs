using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Free polygon outline: the polygon set into Contour is fitted to the box by Compute; an empty
  /// one becomes the rectangle of the box.
  /// </summary>
  [Serializable]
  public class ShapePoly : Shape2
  {
    public ShapePoly()
    {
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public ShapePoly(ShapePoly source)
      : base(source)
    {
    }

    public override object Clone()
    {
      return new ShapePoly(this);
    }

    /// <summary>
    /// Scales and moves the outline so that its bounding box is the box (a side of zero size
    /// keeps its scale); an empty outline becomes the rectangle of the box.
    /// </summary>
    public override void Compute(Vector2 leftBottom, Vector2 rightTop)
    {
      if (contour.PointCount == 0)
      {
        SetRectangle(leftBottom, rightTop);
        return;
      }

      BBox2 box = contour.GetBBox();
      double sx = box.Width > 0.0 ? (rightTop.x - leftBottom.x) / box.Width : 1.0;
      double sy = box.Height > 0.0 ? (rightTop.y - leftBottom.y) / box.Height : 1.0;
      foreach (Vector2 p in contour.Points)
        p.Set(leftBottom.x + (p.x - box.min.x) * sx, leftBottom.y + (p.y - box.min.y) * sy);
    }
  }
}
