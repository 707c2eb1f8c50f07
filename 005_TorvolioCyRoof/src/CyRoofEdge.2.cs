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
  }
}
