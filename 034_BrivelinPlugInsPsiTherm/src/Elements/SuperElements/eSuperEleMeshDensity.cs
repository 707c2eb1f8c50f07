namespace Brivelin.PlugIns.PsiTherm.Elements.SuperElements
{
  /// <summary>
  /// The mesh density of a material area (super element) of a detail.
  /// </summary>
  public enum eSuperEleMeshDensity
  {
    veryTenuous,
    tenuous,
    middle,
    gross
  }
}
