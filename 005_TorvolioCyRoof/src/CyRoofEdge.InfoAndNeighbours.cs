namespace Torvolio.CyRoof
{
  public partial class CyRoofEdge
  {
    /// <summary>
    /// The information on the surface edge that starts at this point (kept in Tag).
    /// </summary>
    public CyRoofEdgeInfo Info
    {
      get { return Tag as CyRoofEdgeInfo; }
      set { Tag = value; }
    }

    /// <summary>
    /// The end point of this edge: the next point of its surface (after the last one the first);
    /// null when the edge belongs to no surface.
    /// </summary>
    public CyRoofEdge P2
    {
      get { return NextEdge; }
    }

    /// <summary>
    /// The edge that starts where this one ends, in the point order of its surface.
    /// </summary>
    public CyRoofEdge NextEdge
    {
      get { return GetNeighbour(1); }
    }

    /// <summary>
    /// The edge that ends where this one starts, in the point order of its surface.
    /// </summary>
    public CyRoofEdge PrevEdge
    {
      get { return GetNeighbour(-1); }
    }

    CyRoofEdge GetNeighbour(int step)
    {
      CyRoofSurface surface = Info != null ? Info.ParentSurface : null;
      if (surface == null)
      {
        return null;
      }
      int index = surface.IndexOfEdge(this);
      int count = surface.Points.Count;
      if (index < 0)
      {
        return null;
      }
      return surface.Points[(index + step + count) % count] as CyRoofEdge;
    }
  }
}
