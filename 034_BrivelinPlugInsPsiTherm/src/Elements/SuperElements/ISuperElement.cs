using Torvolio.CyCore.Graphics2D;
using Torvolio.CyMath.Collections;

namespace Brivelin.PlugIns.PsiTherm.Elements.SuperElements
{
  /// <summary>
  /// A material area (super element) of a detail: its clipped schematic polygons and its
  /// material properties.
  /// </summary>
  public interface ISuperElement
  {
    /// <summary>
    /// The polygons that replace the outline in the schematic representation.
    /// </summary>
    Poly2ExList BoundPolys { get; }

    /// <summary>
    /// The material properties of the area.
    /// </summary>
    SuperElementBaseProperties SuperProps { get; }

    /// <summary>
    /// The 2D properties of the area.
    /// </summary>
    Filled2DProperties Props2D { get; }

    /// <summary>
    /// The detail the area belongs to.
    /// </summary>
    PsiDetailElement ParentObj { get; set; }

    /// <summary>
    /// Highlight the area as overlapping another one.
    /// </summary>
    bool IsDoublePoly { get; set; }

    /// <summary>
    /// True, if the area is a hole cut out of the other areas.
    /// </summary>
    bool IsHole();
  }
}
