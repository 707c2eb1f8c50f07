namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// An element of the plug-in's details (areas, boundaries, evaluation lines, ...).
  /// </summary>
  public interface IPsiThermElement
  {
    bool IsPartOfPsiTherm { get; }

    bool NewCalculationIsNecessary { get; }
  }
}
