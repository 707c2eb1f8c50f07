namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// How the temperature difference of the psi calculation is found: from the boundaries'
  /// temperatures (automatic), the fixed 25 K of DIN 4108, or the value the user defines.
  /// </summary>
  public enum ePsiThermTypeOfDeltaTemperature
  {
    automatic,
    din4108,
    freeDefination
  }
}
