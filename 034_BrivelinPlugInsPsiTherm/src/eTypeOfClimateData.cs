namespace Brivelin.PlugIns.PsiTherm
{
  /// <summary>
  /// The climate data a caller sets on a detail; SetClimateData takes it as the detail's type of
  /// temperature difference (ePsiThermTypeOfDeltaTemperature), value for value.
  /// </summary>
  public enum eTypeOfClimateData
  {
    automatic,
    din4108,
    freeDefination,
    // The kinds the C1 assistant's templates name.
    Celsius,
    eTOCD_RiEi
  }
}
