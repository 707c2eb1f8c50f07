namespace Torvolio.CyMath.HiddenLine
{
  /// <summary>
  /// Smallest distance the hidden line computation still tells apart, for model coordinates in
  /// metres.
  /// </summary>
  public enum eUnitOfMeasurement
  {
    /// <summary>One millimetre (0.001).</summary>
    Millimeter,
  }
}
