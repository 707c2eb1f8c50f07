using System;

using Torvolio.CyMath.Collections;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// A planar polygon cut into simple parts whose areas have plain formulas: rectangles,
  /// trapezoids, triangles, and polygons without holes still to be cut further.
  /// </summary>
  public class DissectionResult3
  {
    #region FIELDS

    readonly Poly3List polygons = new Poly3List();
    readonly Rect3List rectangles = new Rect3List();
    readonly Trapezoid3List trapezoids = new Trapezoid3List();
    readonly Triangle3List triangles = new Triangle3List();
    object tag;

    #endregion // FIELDS

    #region PROPERTIES

    public Poly3List Polygons
    {
      get { return polygons; }
    }

    public Rect3List Rectangles
    {
      get { return rectangles; }
    }

    public Trapezoid3List Trapezoids
    {
      get { return trapezoids; }
    }

    public Triangle3List Triangles
    {
      get { return triangles; }
    }

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    #endregion // PROPERTIES
  }
}
