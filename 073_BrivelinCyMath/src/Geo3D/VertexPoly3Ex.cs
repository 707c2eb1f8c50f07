using System;

using Torvolio.CyMath.Collections;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// Vertex polygon with holes: the first contour is the outline, the others are holes in it.
  /// </summary>
  [Serializable]
  public class VertexPoly3Ex : ICloneable
  {
    #region FIELDS

    VertexPoly3List contours;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public VertexPoly3Ex()
    {
      this.contours = new VertexPoly3List();
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public VertexPoly3Ex(VertexPoly3Ex poly)
    {
      this.contours = poly.contours.Copy();
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// The live contour list: outline first, then the holes.
    /// </summary>
    public VertexPoly3List Contours
    {
      get { return contours; }
    }

    public int ContourCount
    {
      get { return contours.Count; }
    }

    #endregion // PROPERTIES

    #region METHODS

    /// <summary>
    /// Adds a contour (the first one is the outline, later ones are holes).
    /// </summary>
    public void AddContour(VertexPoly3 contour)
    {
      contours.Add(contour);
    }

    public virtual object Clone()
    {
      return new VertexPoly3Ex(this);
    }

    #endregion // METHODS
  }
}
