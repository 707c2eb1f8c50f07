using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// 2D triangle p1, p2, p3.
  /// </summary>
  [Serializable]
  public class Triangle2 : ICloneable
  {
    #region FIELDS

    public Vector2 p1;
    public Vector2 p2;
    public Vector2 p3;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Triangle2()
    {
      p1 = new Vector2();
      p2 = new Vector2();
      p3 = new Vector2();
    }

    /// <summary>
    /// Triangle of copies of the given points.
    /// </summary>
    public Triangle2(Vector2 p1, Vector2 p2, Vector2 p3)
    {
      this.p1 = new Vector2(p1);
      this.p2 = new Vector2(p2);
      this.p3 = new Vector2(p3);
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// Signed area, positive for counter clockwise corners.
    /// </summary>
    public double SignedArea
    {
      get { return 0.5 * (p2 - p1).CrossProduct(p3 - p1); }
    }

    public double Area
    {
      get { return Math.Abs(SignedArea); }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new Triangle2(p1, p2, p3);
    }

    #endregion // METHODS
  }
}
