using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Rectangular outline filling its box.
  /// </summary>
  [Serializable]
  public class ShapeRect : Shape2
  {
    public ShapeRect()
    {
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public ShapeRect(ShapeRect source)
      : base(source)
    {
    }

    public override object Clone()
    {
      return new ShapeRect(this);
    }

    /// <summary>
    /// The rectangle of the box, counter clockwise from its left bottom.
    /// </summary>
    public override void Compute(Vector2 leftBottom, Vector2 rightTop)
    {
      SetRectangle(leftBottom, rightTop);
    }
  }
}
