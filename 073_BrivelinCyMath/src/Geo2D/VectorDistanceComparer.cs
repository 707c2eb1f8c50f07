using System.Collections.Generic;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Orders points by their distance from a reference point, nearest first.
  /// </summary>
  public class VectorDistanceComparer : IComparer<Vector2>
  {
    readonly Vector2 reference;

    public VectorDistanceComparer(Vector2 reference)
    {
      this.reference = new Vector2(reference);
    }

    public int Compare(Vector2 a, Vector2 b)
    {
      return reference.GetDistanceTo(a).CompareTo(reference.GetDistanceTo(b));
    }
  }
}
