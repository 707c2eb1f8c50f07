namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// What a detail calculates, as callers outside the plug-in see it: the psi value, the
  /// temperature factor fRsi, or error when the detail has no calculation settings.
  /// </summary>
  public enum eCalculationType
  {
    error,
    psiValue,
    fRSI
  }
}
