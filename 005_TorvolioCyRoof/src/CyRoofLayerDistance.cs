/*
 * A plain holder pairing a crease with a distance and a projection-zero flag, defaulting to null,
 * 0.0 and false.
 */
namespace Torvolio.CyRoof
{
  public class CyRoofLayerDistance
  {
    public CyRoofCreaseBase creaseReference;
    public double distance;
    public bool projectionZero;

    public CyRoofLayerDistance()
    {
      creaseReference = null;
      distance = 0.0;
      projectionZero = false;
    }
  }
}
