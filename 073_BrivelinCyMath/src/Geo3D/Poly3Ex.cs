using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// Planar 3D polygon with holes: the first contour is the outline, the others are holes in it.
  /// </summary>
  [Serializable]
  public class Poly3Ex : IGeo3D, ICloneable, ISerializable, ICopyable<Poly3Ex>
  {
    #region FIELDS

    Poly3List contours;
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Poly3Ex()
    {
      this.contours = new Poly3List();
    }

    public Poly3Ex(int contourCapacity)
    {
      this.contours = new Poly3List(contourCapacity);
    }

    /// <summary>
    /// Polygon with the given outline (the polygon object itself is kept).
    /// </summary>
    public Poly3Ex(Poly3 outline)
    {
      if (outline == null)
        throw new BaseArgumentNullException("outline");
      this.contours = new Poly3List();
      this.contours.Add(outline);
    }

    /// <summary>
    /// Polygon with the given contours (the polygon objects themselves are kept).
    /// </summary>
    public Poly3Ex(Poly3List contours)
    {
      if (contours == null)
        throw new BaseArgumentNullException("contours");
      this.contours = new Poly3List(contours);
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    /// <summary>
    /// The 2D polygon's contours in the xy plane (z = 0).
    /// </summary>
    public Poly3Ex(Torvolio.CyMath.Geo2D.Poly2Ex poly)
      : this(poly.ContourCount)
    {
      foreach (Torvolio.CyMath.Geo2D.Poly2 p in poly.Contours)
        this.AddContour(new Poly3(p, 0.0));
    }

    /// <summary>
    /// The 2D polygon's contours in the plane z = the given height.
    /// </summary>
    public Poly3Ex(Torvolio.CyMath.Geo2D.Poly2Ex poly, double z)
      : this(poly.ContourCount)
    {
      foreach (Torvolio.CyMath.Geo2D.Poly2 p in poly.Contours)
        this.AddContour(new Poly3(p, z));
    }

    public Poly3Ex(Poly3Ex poly)
    {
      if (poly == null)
        throw new BaseArgumentNullException("poly");
      this.contours = poly.contours.Copy();
      this.tag = poly.tag;
    }

    protected Poly3Ex(SerializationInfo info, StreamingContext context)
    {
      this.contours = (Poly3List)info.GetValue("contours", typeof(Poly3List));
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// The live contour list: outline first, then the holes.
    /// </summary>
    public Poly3List Contours
    {
      get { return contours; }
    }

    public int ContourCount
    {
      get { return contours.Count; }
    }

    /// <summary>
    /// Area of the outline less the areas of the holes.
    /// </summary>
    public double Area
    {
      get
      {
        double area = 0.0;
        for (int i = 0; i < contours.Count; i++)
          area += i == 0 ? contours[i].Area : -contours[i].Area;
        return area;
      }
    }

    /// <summary>
    /// Contour at the index (0 = outline).
    /// </summary>
    public Poly3 this[int index]
    {
      get { return contours[index]; }
      set { contours[index] = value; }
    }

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    #endregion // PROPERTIES

    #region METHODS

    /// <summary>
    /// Adds a contour (the first one is the outline, later ones are holes).
    /// </summary>
    public void AddContour(Poly3 contour)
    {
      contours.Add(contour);
    }

    /// <summary>
    /// Adds a hole contour.
    /// </summary>
    public void AddHole(Poly3 hole)
    {
      contours.Add(hole);
    }

    /// <summary>
    /// Adds a contour (the first one is the outline, later ones are holes).
    /// </summary>
    public void AddPoly(Poly3 contour)
    {
      contours.Add(contour);
    }

    /// <summary>
    /// True when the contour at the index winds against the outline (its normal points the
    /// other way), as holes do. The outline itself is no hole.
    /// </summary>
    public bool ContourIsHole(int index)
    {
      if (index <= 0 || index >= contours.Count)
        return false;
      return contours[index].GetPolygonPlane().Normal.DotProduct(contours[0].GetPolygonPlane().Normal) < 0.0;
    }

    /// <summary>
    /// Turns the point order of every contour around.
    /// </summary>
    public void Revert()
    {
      foreach (Poly3 p in contours)
        p.Points.Reverse();
    }

    /// <summary>
    /// Mirrors every contour in plan at the axis (see Poly3.Mirror); the windings turn over.
    /// </summary>
    public void Mirror(Line3 axis)
    {
      foreach (Poly3 p in contours)
        p.Mirror(axis);
    }

    /// <summary>
    /// Rotates every contour by angle around the axis through center.
    /// </summary>
    public void Rotate(Vector3 center, Vector3 axis, double angle)
    {
      foreach (Poly3 p in contours)
        p.Rotate(center, axis, angle);
    }

    public virtual object Clone()
    {
      return new Poly3Ex(this);
    }

    public void CopyValuesTo(Poly3Ex destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException("destination");
      if (destination == this)
        return;
      destination.contours = this.contours.Copy();
    }

    public void CopyValuesFrom(Poly3Ex source)
    {
      if (source == null)
        throw new BaseArgumentNullException("source");
      source.CopyValuesTo(this);
    }

    public void CopyValuesFrom(IGeo3D source)
    {
      this.CopyValuesFrom((Poly3Ex)source);
    }

    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("contours", contours);
    }

    public BBox3 GetBBox()
    {
      return contours.GetBBox();
    }

    public void Transform(Matrix4 matrix)
    {
      contours.Transform(matrix);
    }

    public void Translate(Vector3 translation)
    {
      foreach (Poly3 p in contours)
        p.Translate(translation);
    }

    /// <summary>
    /// Plane of the outline.
    /// </summary>
    public Plane GetPolygonPlane()
    {
      return contours[0].GetPolygonPlane();
    }

    /// <summary>
    /// Cuts the planar polygon into parts without holes: rectangles, trapezoids, triangles and
    /// other polygons. Holes and the inner corners of a concave outline are cut away in strips across
    /// the plane's horizontal axis, with a cut at each end of every hole and at each corner of a concave
    /// outline, so that no part keeps a hole or an inner corner (an L gives two rectangles).
    /// </summary>
    public DissectionResult3 Dissect()
    {
      DissectionResult3 result = new DissectionResult3();
      if (contours.Count == 0 || contours[0].PointCount < 3)
        return result;

      Matrix34 toPlane = new PlanePN(contours[0].Points[0], contours[0].GetPolygonPlane().Normal).CreateInverseMatrix();
      Matrix34 fromPlane = Matrix34.Invert(toPlane);
      Poly2 outline = ConvertInPlane(toPlane, contours[0]);

      Poly2List pieces = new Poly2List();
      if (contours.Count == 1 && outline.Convex)
        pieces.Add(outline);
      else
      {
        Poly2Ex holes = new Poly2Ex();
        DoubleList cuts = new DoubleList();
        for (int i = 1; i < contours.Count; i++)
        {
          Poly2 hole = ConvertInPlane(toPlane, contours[i]);
          BBox2 holeBox = hole.GetBBox();
          cuts.Add(holeBox.min.x);
          cuts.Add(holeBox.max.x);
          holes.AddContour(hole);
        }
        if (!outline.Convex)
          foreach (Vector2 corner in outline.Points)
            cuts.Add(corner.x);
        Poly2Ex region = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference, new Poly2Ex(outline), holes);

        BBox2 box = outline.GetBBox();
        cuts.Add(box.min.x);
        cuts.Add(box.max.x);
        cuts.RemoveDuplicates(Poly2.EpsilonDist);
        cuts.Sort();
        for (int i = 0; i + 1 < cuts.Count; i++)
        {
          if (cuts[i] < box.min.x || cuts[i + 1] > box.max.x)
            continue;
          Poly2 strip = Poly2.CreateShapeRectangular(cuts[i], box.min.y - 1.0, cuts[i + 1], box.max.y + 1.0);
          pieces.AddRange(Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, region, new Poly2List { strip }));
        }
      }

      foreach (Poly2 piece in pieces)
        AddPiece(result, piece, fromPlane);
      return result;
    }

    static void AddPiece(DissectionResult3 result, Poly2 piece, Matrix34 fromPlane)
    {
      piece.Closed = true;
      piece.Points.RemoveDuplicates(true);
      piece.Points.RemoveColinearPoints(true);
      if (piece.PointCount < 3)
        return;
      if (piece.SignedArea < 0.0)
        piece.Points.Reverse();

      Vector3[] p = new Vector3[piece.PointCount];
      for (int i = 0; i < p.Length; i++)
        p[i] = fromPlane.MultPoint(piece.Points[i].x, piece.Points[i].y, 0.0);

      if (p.Length == 3)
      {
        result.Triangles.Add(new Triangle3(p[0], p[1], p[2]));
        return;
      }
      if (p.Length == 4)
      {
        if (piece.IsRectangle)
        {
          Rect3 rect = new Rect3(p[0], 1.0, 1.0);
          rect.rightBottom.CopyValuesFrom(p[1]);
          rect.rightTop.CopyValuesFrom(p[2]);
          rect.leftTop.CopyValuesFrom(p[3]);
          result.Rectangles.Add(rect);
          return;
        }
        for (int i = 0; i < 2; i++)
        {
          if (piece.GetEdge(i).IsParallelTo(piece.GetEdge(i + 2)))
          {
            result.Trapezoids.Add(new Trapezoid3(p[i], p[i + 1], p[i + 2], p[(i + 3) % 4]));
            return;
          }
        }
      }

      Poly3 poly = new Poly3(p.Length, true);
      foreach (Vector3 v in p)
        poly.Points.Add(v);
      result.Polygons.Add(poly);
    }

    #endregion // METHODS

    #region STATIC METHODS

    /// <summary>
    /// Maps the polygon by the matrix (into a plane's local frame) and keeps x and y.
    /// </summary>
    public static Poly2 ConvertInPlane(Matrix34 matrix, Poly3 poly)
    {
      Poly2 result = new Poly2(poly.PointCount, poly.Closed);
      foreach (Vector3 v in poly.Points)
      {
        Vector3 p = matrix.MultPoint(v);
        result.Points.Add(new Vector2(p.x, p.y, v.Tag));
      }
      return result;
    }

    /// <summary>
    /// Maps every contour by the matrix (into a plane's local frame) and keeps x and y.
    /// </summary>
    public static Poly2Ex ConvertInPlane(Matrix34 matrix, Poly3Ex poly)
    {
      Poly2Ex result = new Poly2Ex(poly.ContourCount);
      foreach (Poly3 p in poly.Contours)
        result.AddContour(ConvertInPlane(matrix, p));
      return result;
    }

    #endregion // STATIC METHODS
  }
}
