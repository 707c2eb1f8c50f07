/*
 * Holds two planes given at construction, plus two untyped slots, mClippObj1 and mClippObj2, that
 * the constructor leaves null.
 */
using Torvolio.CyMath;

namespace FenviVan.MelvaTix.IxreTia
{
    class ClipPlanePair
    {
        public PlanePN mPlane1;
        public PlanePN mPlane2;
        public object mClippObj1;
        public object mClippObj2;

        public ClipPlanePair(PlanePN plane1, PlanePN plane2)
        {
            mPlane1 = plane1;
            mPlane2 = plane2;
        }
    }
}
