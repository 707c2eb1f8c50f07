using System;
using System.Globalization;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Four component vector (homogeneous point, or a sphere as center and radius).
  /// </summary>
  [Serializable]
  public class Vector4
  {
    public double x;
    public double y;
    public double z;
    public double w;

    public Vector4()
    {
    }

    public Vector4(double x, double y, double z, double w)
    {
      this.x = x;
      this.y = y;
      this.z = z;
      this.w = w;
    }

    public override string ToString()
    {
      return string.Format(CultureInfo.InvariantCulture, "({0}, {1}, {2}, {3})", x, y, z, w);
    }
  }
}
