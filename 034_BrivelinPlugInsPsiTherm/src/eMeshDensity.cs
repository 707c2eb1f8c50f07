namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// The mesh density a caller asks for when it creates a heat area; each value is set as the
  /// super element mesh density of the same name.
  /// </summary>
  public enum eMeshDensity
  {
    veryTenuous,
    tenuous,
    middle,
    gross
  }
}
