/*
 * Links a chimney with a roof crease; the constructor takes the chimney first and the crease
 * second.
 */
using Torvolio.CaltaRa.Elements;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.IxreTia
{
    class ElevatorBeamPos
    {
        public BaseRoofCrease crease;
        public BaseChimney chimney;

        public ElevatorBeamPos(BaseChimney baseEle, BaseRoofCrease conEle)
        {
            chimney = baseEle;
            crease = conEle;
        }
    }
}
