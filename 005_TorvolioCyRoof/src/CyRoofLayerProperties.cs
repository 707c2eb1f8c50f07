/*
 * Three independent layer flags, all false by default; CyRoofStyle.CloneLayerAndInit reads
 * withoutEavesbreaks.
 */
namespace Torvolio.CyRoof
{
  public class CyRoofLayerProperties
  {
    public bool claddingLayer;
    public bool withWallDistances;
    public bool withoutEavesbreaks;

    public CyRoofLayerProperties()
    {
      claddingLayer = false;
      withWallDistances = false;
      withoutEavesbreaks = false;
    }
  }
}
