namespace FenviVan.MelvaTix.Elements.Beams
{
  /// <summary>
  /// The beam axis and where it lies on the cross section.
  /// </summary>
  public static class Axis
  {
    /// <summary>
    /// The point of the cross section the axis runs through, numbered as the axis position
    /// buttons of the beam page and the cross section infos of the beam properties number it
    /// (0 centre, 1 to 4 corners, 5 to 8 edge midpoints); AECNcNodeElement.MoveAxis moves the
    /// solid by it.
    /// </summary>
    public enum ReferencePoint
    {
      eCenter = 0,
      eTopRight = 1,
      eTopLeft = 2,
      eBottomLeft = 3,
      eBottomRight = 4,
      eTopCenterMid = 5,
      eMidLeft = 6,
      eTopMid = 7,
      eMidRight = 8
    }
  }
}
