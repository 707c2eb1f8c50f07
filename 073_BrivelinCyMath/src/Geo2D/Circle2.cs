/*
 * A circle is an ellipse whose two radii are set together through Radius, so one value describes
 * it.
 */
using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// 2D circle.
  /// </summary>
  [Serializable]
  public class Circle2 : Ellipse2
  {
    public Circle2(Vector2 center, double radius)
      : base(center, radius, radius)
    {
    }

    public double Radius
    {
      get { return RadiusX; }
      set
      {
        // Both radii are written, because Radius reads back only RadiusX.
        RadiusX = value;
        RadiusY = value;
      }
    }

    public override object Clone()
    {
      return new Circle2(Center, Radius);
    }
  }
}
