using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Brivelin.PlugIns.PsiTherm.Elements.SuperElements
{
  /// <summary>
  /// The corner coordinates of one fixed mesh element (triangle or quadrilateral) of a module
  /// area, kept so that the module is meshed the same way each time it is placed.
  /// </summary>
  [Serializable]
  public class FemEleCoords
  {
    private Vector2[] coords;

    /// <summary>
    /// Copies the corners of the element outline.
    /// </summary>
    public FemEleCoords(Poly2 poly)
    {
      coords = new Vector2[poly.Points.Count];
      for (int i = 0; i < coords.Length; i++)
      {
        coords[i] = new Vector2(poly.Points[i].x, poly.Points[i].y);
      }
    }

    /// <summary>
    /// The corners in outline order.
    /// </summary>
    public Vector2[] Coords
    {
      get { return coords; }
    }
  }
}
