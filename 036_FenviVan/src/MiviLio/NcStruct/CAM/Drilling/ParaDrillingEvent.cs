/*
 * Carries the data for one drilling event. It holds either a free drill axis on a page or a tie
 * piece and purlin pair, each with a diameter, plus a place type recording which case applies.
 */
using Torvolio.CyNcStruct.CAM;            // NcPage
using Torvolio.CyNcStruct.Lib3D;          // RayXYZ
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Beams;

namespace FenviVan.MiviLio.NcStruct.CAM.Drilling
{
    //-------------------------------------------------
    public class ParaDrillingEvent : CncParaEvents
    {
        public NcPage ncPage;
        public AECNcNodeElement ele1;
        public AECNcNodeElement ele2;
        public RayXYZ drillAxisGlobal;
        public double diameter;
        /// <summary>
        /// Stays efree for the page constructor. The tie piece constructor sets eTiePieceWithPurlin
        /// and leaves ncPage and drillAxisGlobal null.
        /// </summary>
        public eDrillingPlaceType placeType = eDrillingPlaceType.efree;

        // Drilling along a free axis on a page
        public ParaDrillingEvent(NcPage ncPage, RayXYZ drillAxisGlobal, double diameter)
        {
            this.ncPage = ncPage;
            this.drillAxisGlobal = drillAxisGlobal;
            this.diameter = diameter;
        }

        // Drilling through a tie piece and a purlin
        public ParaDrillingEvent(BeamTiePiece tiePiece, BeamPurlin purlin, double diameter)
        {
            // In this case ele1 and ele2 hold the tie piece and purlin, and the page and axis stay
            // unset.
            ele1 = tiePiece;
            ele2 = purlin;
            this.diameter = diameter;
            placeType = eDrillingPlaceType.eTiePieceWithPurlin;
        }
    }
}
