/*
 * A plain record pairing a crease reference with a distance and a projectionZero flag, which start
 * as null, 0.0 and false.
 */
namespace C1Roof
{
    public class C1RoofLayerDistance
    {
        //// Felddefinitionen
        public C1RoofCreaseBase creaseReference;
        public double distance;
        public bool projectionZero;

        //// Konstruktoren
        public C1RoofLayerDistance()
        {
            this.creaseReference = null;
            this.distance = 0.0;
            this.projectionZero = false;
            return;
        }
    }
}
