namespace Torvolio.CyMath
{
  /// <summary>
  /// Outcome of <see cref="TextCalculator.Calculate"/>.
  /// </summary>
  public enum TextCalculatorResult
  {
    /// <summary>
    /// The text was a valid expression; the returned value is its result.
    /// </summary>
    Success = 0,

    /// <summary>
    /// The text is empty or no valid expression.
    /// </summary>
    SyntaxError,

    /// <summary>
    /// The Torvolio NC parameter value keeps a result only for NO_ERROR where its Brivelin copy
    /// (066_Torvolio/src/Brivelin/BridaRen/NcParaValue.cs, ComputeValues) tests the default (zero) result.
    /// </summary>
    NO_ERROR = Success,

    /// <summary>
    /// 037 RoofConsEx/MetalCladding/CoordinateTableCrtl.cs:273-303 starts from SyntaxError and keeps the value only
    /// for Ok; any other answer is "A rejected entry".
    /// </summary>
    Ok = Success,
  }
}
