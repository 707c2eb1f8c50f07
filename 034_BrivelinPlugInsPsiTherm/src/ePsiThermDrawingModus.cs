namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// Drawing states of a detail (PsiDetailProperties.SetDrawingElementsModus): which of its
  /// elements and results are drawn.
  /// </summary>
  public enum ePsiThermDrawingModus
  {
    NONE = 0,
    PRINTOUT = 1,
    OnNewPsiDetail = 2,
    FEMOUTPUT = 3
  }
}
