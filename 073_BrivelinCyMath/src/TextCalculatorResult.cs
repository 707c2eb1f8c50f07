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
  }
}
