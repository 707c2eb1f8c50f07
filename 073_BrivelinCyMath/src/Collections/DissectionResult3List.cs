using System;
using System.Collections.Generic;

using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of polygon dissections. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class DissectionResult3List : List<DissectionResult3>
  {
    #region CONSTRUCTORS

    public DissectionResult3List()
    {
    }

    public DissectionResult3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public DissectionResult3List(IEnumerable<DissectionResult3> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(DissectionResult3 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// The parts of all dissections as closed polygons: the polygons still to be cut, then the
    /// rectangles, trapezoids and triangles of each dissection, each part with its Tag.
    /// </summary>
    public Poly3List CreatePolygons()
    {
      Poly3List result = new Poly3List();
      foreach (DissectionResult3 dissection in this)
      {
        foreach (Poly3 poly in dissection.Polygons)
          result.Add(poly);
        foreach (Rect3 rect in dissection.Rectangles)
        {
          Poly3 poly = rect.CreatePolygon();
          poly.Tag = rect.Tag;
          result.Add(poly);
        }
        foreach (Trapezoid3 trapezoid in dissection.Trapezoids)
        {
          Poly3 poly = new Poly3(4, true);
          poly.Points.Add(new Vector3(trapezoid.p1));
          poly.Points.Add(new Vector3(trapezoid.p2));
          poly.Points.Add(new Vector3(trapezoid.p3));
          poly.Points.Add(new Vector3(trapezoid.p4));
          poly.Tag = trapezoid.Tag;
          result.Add(poly);
        }
        foreach (Triangle3 triangle in dissection.Triangles)
        {
          Poly3 poly = triangle.CreatePolygon();
          poly.Tag = triangle.Tag;
          result.Add(poly);
        }
      }
      return result;
    }

    #endregion // METHODS
  }
}
