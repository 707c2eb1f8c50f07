using System;

using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// Mesh triangle of three vertices (held by reference, so meshes can share them).
  /// </summary>
  [Serializable]
  public class VertexTriangle3 : ICloneable
  {
    #region FIELDS

    public Vertex3 p1;
    public Vertex3 p2;
    public Vertex3 p3;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public VertexTriangle3()
    {
      p1 = new Vertex3();
      p2 = new Vertex3();
      p3 = new Vertex3();
    }

    public VertexTriangle3(Vertex3 p1, Vertex3 p2, Vertex3 p3)
    {
      this.p1 = p1;
      this.p2 = p2;
      this.p3 = p3;
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Copy with copied vertices.
    /// </summary>
    public virtual object Clone()
    {
      return new VertexTriangle3(new Vertex3(p1), new Vertex3(p2), new Vertex3(p3));
    }

    /// <summary>
    /// Unit normal of the corners p1, p2, p3 (counter clockwise seen from its side); the zero
    /// vector for a degenerate triangle.
    /// </summary>
    public Vector3 CalcNormal()
    {
      Vector3 normal = (p2 - p1).CrossProduct(p3 - p1);
      normal.Normalize();
      return normal;
    }

    /// <summary>
    /// Copies the corner positions into the triangle.
    /// </summary>
    public void CopyValuesTo(Triangle3 destination)
    {
      destination.p1.CopyValuesFrom(p1);
      destination.p2.CopyValuesFrom(p2);
      destination.p3.CopyValuesFrom(p3);
    }

    /// <summary>
    /// Copies x and y of the corner positions into the 2D triangle.
    /// </summary>
    public void CopyValuesTo(Triangle2 destination)
    {
      destination.p1.Set(p1.x, p1.y);
      destination.p2.Set(p2.x, p2.y);
      destination.p3.Set(p3.x, p3.y);
    }

    #endregion // METHODS
  }
}
