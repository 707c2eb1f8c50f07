/*
 * A plain record of four layer switches (cladding layer, with wall distances, without eaves breaks
 * and without dormers), all false when constructed.
 */
namespace C1Roof
{
    public class C1RoofLayerProperties
    {
        //// Felddefinitionen
        public bool claddingLayer;
        public bool withWallDistances;
        public bool withoutEavesbreaks;
        public bool withoutDormers;

        //// Konstruktoren
        public C1RoofLayerProperties()
        {
            this.claddingLayer = false;
            this.withWallDistances = false;
            this.withoutEavesbreaks = false;
            this.withoutDormers = false;
            return;
        }
    }
}
