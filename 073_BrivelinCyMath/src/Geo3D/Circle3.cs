using System;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// Circle in the plane through Center with the given Normal.
  /// </summary>
  [Serializable]
  public class Circle3 : Ellipse3
  {
    public Circle3(Vector3 center, double radius, Vector3 normal)
      : base(center, radius, radius, normal)
    {
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Circle3(Circle3 circle)
      : base(circle)
    {
    }

    public double Radius
    {
      get { return RadiusX; }
      set
      {
        RadiusX = value;
        RadiusY = value;
      }
    }

    public override object Clone()
    {
      return new Circle3(this);
    }
  }
}
