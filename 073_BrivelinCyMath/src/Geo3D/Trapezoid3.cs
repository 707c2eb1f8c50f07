using System;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// Planar quadrangle p1..p4 whose edges p1-p2 and p3-p4 are parallel (part of a polygon
  /// dissection).
  /// </summary>
  [Serializable]
  public class Trapezoid3 : ICloneable
  {
    #region FIELDS

    public Vector3 p1;
    public Vector3 p2;
    public Vector3 p3;
    public Vector3 p4;

    [NonSerialized]
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// Trapezoid of copies of the corners; p1-p2 and p3-p4 must be parallel.
    /// </summary>
    public Trapezoid3(Vector3 p1, Vector3 p2, Vector3 p3, Vector3 p4)
    {
      this.p1 = new Vector3(p1);
      this.p2 = new Vector3(p2);
      this.p3 = new Vector3(p3);
      this.p4 = new Vector3(p4);
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    /// <summary>
    /// Half the sum of the parallel edges times their distance.
    /// </summary>
    public double Area
    {
      get
      {
        Line3 a = GetParallelEdge(true);
        Line3 b = GetParallelEdge(false);
        return 0.5 * (a.Length + b.Length) * a.GetDistanceTo(b.p1);
      }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new Trapezoid3(p1, p2, p3, p4);
    }

    /// <summary>
    /// One of the two parallel edges: p1-p2 for first, else p3-p4.
    /// </summary>
    public Line3 GetParallelEdge(bool first)
    {
      return first ? new Line3(p1, p2) : new Line3(p3, p4);
    }

    #endregion // METHODS
  }
}
