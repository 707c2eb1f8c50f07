using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Four 2D points p1 to p4 (corners of a quadrangle, or four corner offsets).
  /// </summary>
  [Serializable]
  public class Quadrangle2 : ICloneable
  {
    #region FIELDS

    public Vector2 p1;
    public Vector2 p2;
    public Vector2 p3;
    public Vector2 p4;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Quadrangle2()
    {
      p1 = new Vector2();
      p2 = new Vector2();
      p3 = new Vector2();
      p4 = new Vector2();
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Quadrangle2(Quadrangle2 source)
    {
      p1 = new Vector2(source.p1);
      p2 = new Vector2(source.p2);
      p3 = new Vector2(source.p3);
      p4 = new Vector2(source.p4);
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    public virtual object Clone()
    {
      return new Quadrangle2(this);
    }

    /// <summary>
    /// Copies the four points of the source into this one's points.
    /// </summary>
    public void CopyValuesFrom(Quadrangle2 source)
    {
      p1.CopyValuesFrom(source.p1);
      p2.CopyValuesFrom(source.p2);
      p3.CopyValuesFrom(source.p3);
      p4.CopyValuesFrom(source.p4);
    }

    #endregion // METHODS
  }
}
