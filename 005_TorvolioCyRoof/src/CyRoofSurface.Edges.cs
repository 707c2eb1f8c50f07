using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;

namespace Torvolio.CyRoof
{
  public partial class CyRoofSurface
  {
    /// <summary>
    /// Appends an edge (its point, with the edge info in its tag) to the outline.
    /// </summary>
    public void Add(CyRoofEdge edge)
    {
      Points.Add(edge);
    }

    /// <summary>
    /// Adds a hole; the hole list is made on the first one and the hole gets this surface as
    /// its parent, so that its IsHole is true.
    /// </summary>
    public void AddHole(CyRoofSurface hole)
    {
      if (holes == null)
      {
        holes = new Poly3List();
      }
      hole.SetParentSurface(this);
      holes.Add(hole);
    }

    /// <summary>
    /// Adds a rung of a curved surface; the rung list is made on the first one (so IsCurved
    /// becomes true) and the rung gets this surface as its parent.
    /// </summary>
    public void AddRung(CyRoofSurface rung)
    {
      if (rungs == null)
      {
        rungs = new Poly3List();
      }
      rung.SetParentSurface(this);
      rungs.Add(rung);
    }

    /// <summary>
    /// Replaces the outline by the points of the polygon, each an edge of this surface without
    /// a type.
    /// </summary>
    public void SetCoordinates(Poly3 poly)
    {
      Points.Clear();
      foreach (Vector3 point in poly.Points)
      {
        Points.Add(new CyRoofEdge(point.x, point.y, point.z, new CyRoofEdgeInfo(this)));
      }
      Closed = poly.Closed;
    }

    /// <summary>
    /// The edge that starts at the point of the index (its point, P2 its end), or null when that
    /// point is no edge.
    /// </summary>
    public new CyRoofEdge GetEdge(int index)
    {
      return Points[index] as CyRoofEdge;
    }

    /// <summary>
    /// The info of the edge at the index, or null when that point carries none.
    /// </summary>
    public CyRoofEdgeInfo GetEdgeInfo(int index)
    {
      CyRoofEdge edge = Points[index] as CyRoofEdge;
      return edge != null ? edge.Info : null;
    }

    /// <summary>
    /// The edges of the outline in their order, each a CyRoofEdge (its point is where the edge
    /// starts, P2 where it ends). withDir is accepted for the callers of the earlier form; the
    /// edges always keep the direction of the outline.
    /// </summary>
    public Vector3List GetEdgeList(bool withDir)
    {
      Vector3List edges = new Vector3List();
      foreach (Vector3 point in Points)
      {
        if (point is CyRoofEdge)
        {
          edges.Add(point);
        }
      }
      return edges;
    }

    /// <summary>
    /// The edges of the outline as rays from their start to their end point, each tagged with
    /// its CyRoofEdge. With getDir the rays run along the outline; without it each runs from its
    /// lower to its higher end (z), so that two surfaces give the same ray for a shared edge.
    /// </summary>
    public RayXYZArray GetEdges(bool getDir)
    {
      RayXYZArray rays = new RayXYZArray();
      foreach (Vector3 point in GetEdgeList(getDir))
      {
        CyRoofEdge edge = (CyRoofEdge)point;
        Vector3 end = edge.P2;
        if (end == null)
        {
          continue;
        }
        if (getDir || edge.z <= end.z)
        {
          rays.Add(new RayXYZ(true, edge, end, edge));
        }
        else
        {
          rays.Add(new RayXYZ(true, end, edge, edge));
        }
      }
      return rays;
    }

    /// <summary>
    /// The first edge of the type (one of the CyRoofEdgeInfo.EDGE_ constants), or null.
    /// </summary>
    public CyRoofEdge FindEdge(int typ)
    {
      return FindEdge(null, typ, null, 0.0);
    }

    /// <summary>
    /// The first edge of the type on which the point lies (ends included, within useTol), or null.
    /// </summary>
    public CyRoofEdge FindEdge(int typ, Vector3 point, double useTol)
    {
      return FindEdge(null, typ, point, useTol);
    }

    /// <summary>
    /// The first edge other than the one given on which the point lies (within useTol), e.g. the
    /// edge that adjoins the given one at its end point; null when there is none.
    /// </summary>
    public CyRoofEdge FindEdge(CyRoofEdge other, Vector3 point, double useTol)
    {
      return FindEdge(other, -1, point, useTol);
    }

    /// <summary>
    /// The first edge on which the point lies (within useTol) and along which the direction does
    /// not run, i.e. the edge a ray in that direction meets at the point; null when there is none.
    /// </summary>
    public CyRoofEdge FindEdge(Vector3 point, Vector3 dir, double useTol)
    {
      foreach (Vector3 item in Points)
      {
        CyRoofEdge edge = item as CyRoofEdge;
        Vector3 end = edge == null ? null : edge.P2;
        if (end == null || !Vector3.OnLineSegment(point, edge, end, useTol))
        {
          continue;
        }
        if (dir != null && (end - edge).IsParallelTo(dir))
        {
          continue;
        }
        return edge;
      }
      return null;
    }

    /// <summary>
    /// The first edge other than the one given, of the type (-1: any type), on which the point
    /// lies (within useTol; no point: any edge of the type); null when there is none.
    /// </summary>
    public CyRoofEdge FindEdge(CyRoofEdge other, int typ, Vector3 point, double useTol)
    {
      foreach (Vector3 item in Points)
      {
        CyRoofEdge edge = item as CyRoofEdge;
        if (edge == null || ReferenceEquals(edge, other))
        {
          continue;
        }
        if (typ >= 0 && (edge.Info == null || edge.Info.TypeID != typ))
        {
          continue;
        }
        if (point != null)
        {
          Vector3 end = edge.P2;
          if (end == null || !Vector3.OnLineSegment(point, edge, end, useTol))
          {
            continue;
          }
        }
        return edge;
      }
      return null;
    }

    /// <summary>
    /// True when the surface belongs to a crease of a dormer section.
    /// </summary>
    public bool IsFromDormer
    {
      get { return mParentCrease != null && mParentCrease.ParentSection != null && mParentCrease.ParentSection.IsDormer; }
    }

    /// <summary>
    /// True when the surface belongs to a wing crease of a dormer.
    /// </summary>
    public bool IsDormerWing
    {
      get { return mParentCrease != null && mParentCrease.IsDormerWing; }
    }

    /// <summary>
    /// The index of the edge object in the outline (by reference), or -1.
    /// </summary>
    internal int IndexOfEdge(CyRoofEdge edge)
    {
      for (int i = 0; i < Points.Count; i++)
      {
        if (ReferenceEquals(Points[i], edge))
        {
          return i;
        }
      }
      return -1;
    }
  }
}
