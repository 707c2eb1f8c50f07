namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// What a detail that is about to be created shall be: its mode (detail, module, module
  /// reference) and the kind of module calculation. The new detail takes both into its properties.
  /// </summary>
  public class PsiDetailState
  {
    public ePsiThermModus Modus { get; set; }

    public ePsiThermModuleCalcType ModuleCalcTyp { get; set; }
  }
}
