using Torvolio.CyMath.Collections;
using Torvolio.CyRoof;
using Torvolio.CySolid.Collections;

namespace FenviVan.MelvaTix.Elements.Roof
{
  /// <summary>
  /// Working data of BaseRoofMergeGroup: a crease of a roof section with the holes cut into its
  /// surfaces, or a roof surface with the solids to be cut away from it.
  /// </summary>
  internal class LayerRoofmergegroupHelper
  {
    public CyRoofSection section;
    public CyRoofCreaseBase crease;
    public CyRoofSurface surface;
    public Poly3List holes;
    public SolidCollList diffSolids;

    public LayerRoofmergegroupHelper(CyRoofSection section, CyRoofCreaseBase crease, CyRoofSurface surface)
    {
      this.section = section;
      this.crease = crease;
      this.surface = surface;
    }
  }
}
