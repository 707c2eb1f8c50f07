/*
 * Fixed angle values: a right angle in radians and the degrees-to-radians factor.
 */
using System;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Mathematical constants.
  /// </summary>
  public static class Constants
  {
    public const double PIover2 = 0.5 * Math.PI;
    public const double Deg2Rad = Math.PI / 180.0;
  }
}
