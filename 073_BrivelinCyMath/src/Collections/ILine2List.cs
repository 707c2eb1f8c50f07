using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 2D lines that can be added to (symbol outlines of the opening constructions).
  /// </summary>
  public interface ILine2List
  {
    /// <summary>
    /// Appends the line and returns its index.
    /// </summary>
    int Add(Line2 line);
  }
}
