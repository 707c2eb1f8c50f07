using System;

namespace Torvolio.CyMath
{
  /// <summary>
  /// The tolerant comparisons and rounding of Util, callable on a double value
  /// (value.NearZero(), a.NearEqual(b), value.Abs(), value.Round()).
  /// </summary>
  public static class DoubleExtensions
  {
    public static bool NearZero(this double value)
    {
      return Util.NearZero(value);
    }

    public static bool NearZero(this double value, double tolerance)
    {
      return Util.NearZero(value, tolerance);
    }

    public static bool NearEqual(this double a, double b)
    {
      return Util.NearEqual(a, b);
    }

    public static bool NearEqual(this double a, double b, double tolerance)
    {
      return Util.NearEqual(a, b, tolerance);
    }

    public static double Abs(this double value)
    {
      return Math.Abs(value);
    }

    public static double Round(this double value)
    {
      return Util.Round(value);
    }
  }
}
