namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// How a module detail is calculated: not at all (none), as the reference detail, with its real
  /// geometry, or with a replacement of the frame.
  /// </summary>
  public enum ePsiThermModuleCalcType
  {
    none,
    reference,
    real_geometry,
    replacement
  }
}
