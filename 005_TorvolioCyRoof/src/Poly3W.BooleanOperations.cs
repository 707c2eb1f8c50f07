using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyRoof
{
  public partial class Poly3W
  {
    /// <summary>
    /// The area the polygons of a share with those of b (each list the union of its polygons),
    /// as polygons in the plane of a's first polygon; null when a is empty. All polygons are
    /// taken to lie in that plane.
    /// </summary>
    public static Poly3List Intersection(Poly3List a, Poly3List b)
    {
      return Clip(Poly2Clipper.OperationType.Intersection, a, b);
    }

    /// <summary>
    /// The union of the polygons (all in the plane of the first one), as polygons in that plane;
    /// polygons that overlap become one. Null when the list is empty.
    /// </summary>
    public static Poly3List Union(Poly3List polys)
    {
      return Clip(Poly2Clipper.OperationType.Union, polys, new Poly3List());
    }

    /// <summary>
    /// What is left of basePoly when the polygons of cut are taken away (all in basePoly's
    /// plane), as polygons in that plane; empty when nothing is left.
    /// </summary>
    public static Poly3List Difference(Poly3 basePoly, Poly3List cut)
    {
      Poly3List subject = new Poly3List();
      subject.Add(basePoly);
      return Clip(Poly2Clipper.OperationType.Difference, subject, cut);
    }

    static Poly3List Clip(Poly2Clipper.OperationType operation, Poly3List subject, Poly3List clip)
    {
      if (subject == null || subject.Count == 0)
      {
        return null;
      }
      // the polygons are clipped in the local frame of the first polygon's plane
      Plane plane = subject[0].GetPolygonPlane();
      Matrix4 toLocal = plane.CreateInverseMatrix();
      Matrix4 toWorld = plane.CreateMatrix();
      Poly2List subject2 = ToLocal(subject, toLocal);
      Poly2List clip2 = ToLocal(clip, toLocal);
      Poly3List result = new Poly3List();
      foreach (Poly2 poly2 in Poly2Clipper.Clip(operation, subject2, clip2))
      {
        Poly3W poly = new Poly3W();
        foreach (Vector2 point in poly2.Points)
        {
          poly.Points.Add(toWorld.MultPoint(point.x, point.y, 0.0));
        }
        poly.Closed = true;
        result.Add(poly);
      }
      return result;
    }

    static Poly2List ToLocal(Poly3List polys, Matrix4 toLocal)
    {
      Poly2List result = new Poly2List();
      if (polys == null)
      {
        return result;
      }
      foreach (Poly3 poly in polys)
      {
        Poly2 poly2 = new Poly2();
        foreach (Vector3 point in poly.Points)
        {
          Vector3 local = toLocal.MultPoint(point);
          poly2.Points.Add(new Vector2(local.x, local.y));
        }
        poly2.Closed = true;
        result.Add(poly2);
      }
      return result;
    }
  }
}
