namespace Torvolio.CyVisu.Public
{
  /// <summary>
  /// The kind of drag points a drag points node shows: the points of an object relative to it,
  /// its coordinate points that can be moved, or the points where a new point can be inserted.
  /// </summary>
  public enum DragpointsType
  {
    RelativePoints,
    ChangeableCoordinatesPoints,
    InsertionPoints
  }
}
