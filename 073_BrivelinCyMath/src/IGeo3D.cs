using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath
{
  /// <summary>
  /// 3D geometry object.
  /// </summary>
  public interface IGeo3D : ITransformable
  {
    /// <summary>
    /// Gets the bounding box of the object.
    /// </summary>
    BBox3 GetBBox();

    /// <summary>
    /// Copies the values of the source, an object of the same kind, into this object.
    /// </summary>
    void CopyValuesFrom(IGeo3D source);
  }
}
