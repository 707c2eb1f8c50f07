namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// The material of a module's frame in its replacement calculation: none, wood or plastic
  /// (Holz_KST), metal.
  /// </summary>
  public enum ePsiThermModuleFrameMat
  {
    None,
    Holz_KST,
    Metall
  }
}
