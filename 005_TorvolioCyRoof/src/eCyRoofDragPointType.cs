namespace Torvolio.CyRoof
{
  /// <summary>
  /// Kind of a roof drag point (kept as a number in the point's Tag).
  /// </summary>
  public enum eCyRoofDragPointType
  {
    None = 0
  }
}
