namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// The place of a module's frame in its replacement calculation: none, parapet (Bruestung), reveal
  /// (Laibung) or lintel (Sturz).
  /// </summary>
  public enum ePsiThermModuleFrameTyp
  {
    None,
    Bruestung,
    Laibung,
    Sturz
  }
}
