using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Circle or ellipse inscribed in its box.
  /// </summary>
  [Serializable]
  public class ShapeCircle : Shape2
  {
    public ShapeCircle()
    {
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public ShapeCircle(ShapeCircle source)
      : base(source)
    {
    }

    public override object Clone()
    {
      return new ShapeCircle(this);
    }

    /// <summary>
    /// The ellipse touching the four sides of the box, counter clockwise from its right end.
    /// </summary>
    public override void Compute(Vector2 leftBottom, Vector2 rightTop)
    {
      Vector2 center = new Vector2(0.5 * (leftBottom.x + rightTop.x), 0.5 * (leftBottom.y + rightTop.y));
      Ellipse2 ellipse = new Ellipse2(center, 0.5 * (rightTop.x - leftBottom.x), 0.5 * (rightTop.y - leftBottom.y));
      contour.CopyValuesFrom(ellipse.Discretize());
    }
  }
}
