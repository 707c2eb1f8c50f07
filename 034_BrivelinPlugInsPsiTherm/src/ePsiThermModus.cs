namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// What a detail is: a plain thermal bridge detail, a module (a window or roof window built into
  /// its wall) or a module's reference detail.
  /// </summary>
  public enum ePsiThermModus
  {
    psiTherm,
    psiTherm_Module,
    psiTherm_Refenz
  }
}
