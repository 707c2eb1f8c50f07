namespace Torvolio.CyMath
{
  /// <summary>
  /// Geometry that can be transformed by a matrix.
  /// </summary>
  public interface ITransformable
  {
    /// <summary>
    /// Applies the transformation matrix in place.
    /// </summary>
    void Transform(Matrix4 matrix);
  }
}
