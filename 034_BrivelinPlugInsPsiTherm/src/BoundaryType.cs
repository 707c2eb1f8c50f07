namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// The kind of a heat boundary of a detail. Its number is also the sub type under which the
  /// boundary's properties are registered (inside 0, outside 1, free 2); the "Free" variants are
  /// the forms that CreateHeatBoundary stores inside and outside boundaries as.
  /// </summary>
  public enum BoundaryType
  {
    inside,
    outside,
    free,
    insideFree,
    outsideFree,
    earth,
    adiabat
  }
}
