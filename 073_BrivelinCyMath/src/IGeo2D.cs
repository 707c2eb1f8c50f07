using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath
{
  /// <summary>
  /// 2D geometry object.
  /// </summary>
  public interface IGeo2D
  {
    /// <summary>
    /// Gets the bounding box of the object.
    /// </summary>
    BBox2 GetBBox();
  }
}
