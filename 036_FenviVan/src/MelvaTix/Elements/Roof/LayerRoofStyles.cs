using System.Collections.Generic;
using Torvolio.CyRoof;

namespace FenviVan.MelvaTix.Elements.Roof
{
  /// <summary>
  /// The layer roof styles BaseRoofMergeGroup calculates for all its roof children at once and
  /// keeps on the help element, one entry per child in child order (null when the calculation
  /// failed).
  /// </summary>
  internal class LayerRoofStyles
  {
    public List<CyRoofStyle> roofs;

    public LayerRoofStyles(List<CyRoofStyle> roofs)
    {
      this.roofs = roofs;
    }
  }
}
