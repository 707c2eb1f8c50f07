using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Outline of an opening construction part (frame, casement, filling): a closed polygon that
  /// Compute builds to fill the box given by its left bottom and right top corner.
  /// </summary>
  [Serializable]
  public abstract class Shape2 : ICloneable
  {
    #region FIELDS

    /// <summary>
    /// The outline.
    /// </summary>
    protected Poly2 contour;

    #endregion // FIELDS

    #region CONSTRUCTORS

    protected Shape2()
    {
      this.contour = new Poly2();
      this.contour.Closed = true;
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    protected Shape2(Shape2 source)
    {
      this.contour = new Poly2(source.contour);
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// The live outline.
    /// </summary>
    public Poly2 Contour
    {
      get { return contour; }
    }

    /// <summary>
    /// True while the outline has no points.
    /// </summary>
    public bool IsEmpty
    {
      get { return contour.PointCount == 0; }
    }

    #endregion // PROPERTIES

    #region METHODS

    /// <summary>
    /// Builds the outline in the box from leftBottom to rightTop.
    /// </summary>
    public abstract void Compute(Vector2 leftBottom, Vector2 rightTop);

    public abstract object Clone();

    /// <summary>
    /// Copies the outline (and in derived shapes their parameters) of the source.
    /// </summary>
    public virtual void CopyValuesFrom(Shape2 source)
    {
      if (ReferenceEquals(source, this))
        return;
      this.contour.CopyValuesFrom(source.contour);
    }

    /// <summary>
    /// Copy of the outline moved outwards by distance (inwards when negative).
    /// </summary>
    public Poly2 CreateInflatedContour(double distance)
    {
      Poly2 inflated = new Poly2(contour);
      inflated.Inflate(distance);
      return inflated;
    }

    /// <summary>
    /// Sets the outline to the rectangle of the box, counter clockwise from its left bottom.
    /// </summary>
    protected void SetRectangle(Vector2 leftBottom, Vector2 rightTop)
    {
      contour.Points.Clear();
      contour.Points.Add(new Vector2(leftBottom.x, leftBottom.y));
      contour.Points.Add(new Vector2(rightTop.x, leftBottom.y));
      contour.Points.Add(new Vector2(rightTop.x, rightTop.y));
      contour.Points.Add(new Vector2(leftBottom.x, rightTop.y));
      contour.Closed = true;
    }

    #endregion // METHODS
  }
}
