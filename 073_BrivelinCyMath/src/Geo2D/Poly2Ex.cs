using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// 2D polygon with holes: the first contour is the outline, the others are holes in it.
  /// </summary>
  [Serializable]
  public class Poly2Ex : IGeo2D, ITransformable, ICloneable, ISerializable, ICopyable<Poly2Ex>
  {
    #region FIELDS

    Poly2List contours;
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Poly2Ex()
    {
      this.contours = new Poly2List();
    }

    public Poly2Ex(int contourCapacity)
    {
      this.contours = new Poly2List(contourCapacity);
    }

    /// <summary>
    /// Polygon with the given outline (the polygon object itself is kept).
    /// </summary>
    public Poly2Ex(Poly2 outline)
    {
      if (outline == null)
        throw new BaseArgumentNullException("outline");
      this.contours = new Poly2List();
      this.contours.Add(outline);
    }

    /// <summary>
    /// Polygon with the given contours (the polygon objects themselves are kept).
    /// </summary>
    public Poly2Ex(Poly2List contours)
    {
      if (contours == null)
        throw new BaseArgumentNullException("contours");
      this.contours = new Poly2List(contours);
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Poly2Ex(Poly2Ex poly)
    {
      if (poly == null)
        throw new BaseArgumentNullException("poly");
      this.contours = poly.contours.Copy();
      this.tag = poly.tag;
    }

    /// <summary>
    /// xy projection of a 3D polygon with holes.
    /// </summary>
    public Poly2Ex(Torvolio.CyMath.Geo3D.Poly3Ex poly)
    {
      if (poly == null)
        throw new BaseArgumentNullException("poly");
      this.contours = new Poly2List(poly.ContourCount);
      foreach (Torvolio.CyMath.Geo3D.Poly3 p in poly.Contours)
        this.contours.Add(new Poly2(p));
      this.tag = poly.Tag;
    }

    protected Poly2Ex(SerializationInfo info, StreamingContext context)
    {
      this.contours = (Poly2List)info.GetValue("contours", typeof(Poly2List));
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// The live contour list: outline first, then the holes.
    /// </summary>
    /// <summary>
    /// True when both have as many contours and these are pairwise near equal.
    /// </summary>
    public bool NearEqual(Poly2Ex poly)
    {
      if (poly == null || poly.ContourCount != this.ContourCount)
        return false;
      for (int i = 0; i < this.ContourCount; i++)
        if (!this.contours[i].NearEqual(poly.contours[i]))
          return false;
      return true;
    }

    public Poly2List Contours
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
    public Poly2 this[int index]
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
    public void AddContour(Poly2 contour)
    {
      contours.Add(contour);
    }

    /// <summary>
    /// Adds a hole contour.
    /// </summary>
    public void AddHole(Poly2 hole)
    {
      contours.Add(hole);
    }

    /// <summary>
    /// Adds a contour (the first one is the outline, later ones are holes).
    /// </summary>
    public void AddPoly(Poly2 contour)
    {
      contours.Add(contour);
    }

    /// <summary>
    /// True when the contour at the index winds against the outline, as holes do. The outline
    /// itself is no hole.
    /// </summary>
    public bool ContourIsHole(int index)
    {
      if (index <= 0 || index >= contours.Count)
        return false;
      return contours[index].SignedArea * contours[0].SignedArea < 0.0;
    }

    public virtual object Clone()
    {
      return new Poly2Ex(this);
    }

    public void CopyValuesTo(Poly2Ex destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException("destination");
      if (destination == this)
        return;
      destination.contours = this.contours.Copy();
    }

    public void CopyValuesFrom(Poly2Ex source)
    {
      if (source == null)
        throw new BaseArgumentNullException("source");
      source.CopyValuesTo(this);
    }

    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("contours", contours);
    }

    public BBox2 GetBBox()
    {
      return contours.GetBBox();
    }

    public void Transform(Matrix4 matrix)
    {
      contours.Transform(matrix);
    }

    public void Translate(double dx, double dy)
    {
      contours.Translate(dx, dy);
    }

    public void Translate(Vector2 translation)
    {
      contours.Translate(translation.x, translation.y);
    }

    /// <summary>
    /// Reverses the point order of every contour.
    /// </summary>
    public void Revert()
    {
      foreach (Poly2 p in contours)
        p.Revert();
    }

    public void Rotate(Vector2 center, double angle)
    {
      foreach (Poly2 p in contours)
        p.Rotate(center, angle);
    }

    /// <summary>
    /// True when the point lies inside the outline and in none of the holes.
    /// </summary>
    public bool IsPointInside(Vector2 point)
    {
      if (contours.Count == 0 || !contours[0].IsPointInside(point))
        return false;
      for (int i = 1; i < contours.Count; i++)
        if (contours[i].IsPointInside(point))
          return false;
      return true;
    }

    #endregion // METHODS

    #region STATIC METHODS

    /// <summary>
    /// Clips two polygons with holes and groups the result into polygons with holes: every
    /// counter clockwise outline with the clockwise holes that lie in it.
    /// </summary>
    public static List<Poly2Ex> ClipPoly2Ex(Poly2Clipper.OperationType operation, Poly2Ex subject, Poly2Ex clip)
    {
      Poly2Ex all = Poly2Clipper.Clip(operation, subject, clip);
      List<Poly2Ex> result = new List<Poly2Ex>();
      List<Poly2> holes = new List<Poly2>();
      foreach (Poly2 p in all.Contours)
      {
        if (p.SignedArea >= 0.0)
          result.Add(new Poly2Ex(p));
        else
          holes.Add(p);
      }
      foreach (Poly2 hole in holes)
      {
        Poly2Ex owner = null;
        foreach (Poly2Ex outline in result)
          if (outline.Contours[0].IsPointInside(hole.Points[0], true, true)
              && (owner == null || outline.Contours[0].Area < owner.Contours[0].Area))
            owner = outline;
        if (owner != null)
          owner.AddHole(hole);
      }
      return result;
    }

    /// <summary>
    /// The union of all polygons with holes: the resulting outlines, each with its holes.
    /// </summary>
    public static Poly2ExList Union(List<Poly2Ex> polys)
    {
      Poly2ExList result = new Poly2ExList();
      foreach (Poly2Ex poly in polys)
      {
        Poly2Ex merged = new Poly2Ex();
        foreach (Poly2Ex part in result)
          foreach (Poly2 contour in part.Contours)
            merged.AddContour(contour);
        result = new Poly2ExList(ClipPoly2Ex(Poly2Clipper.OperationType.Union, merged, poly));
      }
      return result;
    }

    #endregion // STATIC METHODS
  }
}
