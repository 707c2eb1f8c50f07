using System;

using Torvolio.CyMath.Collections;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// 3D polygon of mesh vertices (points with normals and texture coordinates).
  /// </summary>
  [Serializable]
  public class VertexPoly3 : ICloneable
  {
    #region FIELDS

    Vertex3List points;
    bool closed;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// Empty closed polygon.
    /// </summary>
    public VertexPoly3()
    {
      this.points = new Vertex3List();
      this.closed = true;
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public VertexPoly3(VertexPoly3 poly)
    {
      this.points = poly.points.Copy();
      this.closed = poly.closed;
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// The live list of vertices.
    /// </summary>
    public Vertex3List Points
    {
      get { return points; }
    }

    public int PointCount
    {
      get { return points.Count; }
    }

    public bool Closed
    {
      get { return closed; }
      set { closed = value; }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new VertexPoly3(this);
    }

    #endregion // METHODS
  }
}
