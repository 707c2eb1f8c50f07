namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// The calculation a detail runs: the psi value, the psi value of a wall on a base plate, or
  /// the temperature factor (f value).
  /// </summary>
  public enum ePsiThermTypeOfCalculation
  {
    psiValue,
    psiValueWallSole,
    fValue,
    psivalue
  }
}
