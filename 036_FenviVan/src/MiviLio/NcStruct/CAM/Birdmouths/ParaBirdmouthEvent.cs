/*
 * Carries the inputs for placing a birdmouth. Each constructor fixes placeType and fills only what
 * that placement needs: one supporting element, two supporting elements, or three supporting
 * planes. Fields a constructor does not set keep their default values, so which fields are
 * meaningful depends on placeType.
 */
using Torvolio.CyMath;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Beams;

namespace FenviVan.MiviLio.NcStruct.CAM.Birdmouths
{
    public class ParaBirdmouthEvent : CncParaEvents
    {
        /// <summary>
        /// Set by each constructor to eAutomatic, eHipValleyRafterToPurlin or eSupportingPlanes,
        /// matching the data that constructor stores.
        /// </summary>
        public eBirdmouthPlaceType placeType;

        public AECNcNodeElement birdMouthElement;
        public AECNcNodeElement supportingElement1;
        /// <summary>
        /// Set only by the two-element constructor.
        /// </summary>
        public AECNcNodeElement supportingElement2;
        /// <summary>
        /// The three planes are set only by the plane constructor; the element constructors leave
        /// them at their defaults.
        /// </summary>
        public PlanePN suppPlane1;
        public PlanePN suppPlane2;
        public PlanePN suppPlane3;

        /// <summary>
        /// Every constructor copies withMarking here.
        /// </summary>
        public bool withMarkingOnSupportingElement;

        //Constructor append a birdmouth on Beam
        public ParaBirdmouthEvent(AECNcNodeElement birdEle, AECNcNodeElement suppEle, bool withMarking)
        {
            placeType = eBirdmouthPlaceType.eAutomatic;
            birdMouthElement = birdEle;
            supportingElement1 = suppEle;

            withMarkingOnSupportingElement = withMarking;
        }


        //Constructor append a birdmouth on Beam
        public ParaBirdmouthEvent(AECNcNodeElement birdEle, AECNcNodeElement suppEle1,
                                                               AECNcNodeElement suppEle2, bool withMarking)
        {
            placeType = eBirdmouthPlaceType.eHipValleyRafterToPurlin;
            birdMouthElement = birdEle;
            supportingElement1 = suppEle1;
            supportingElement2 = suppEle2;

            withMarkingOnSupportingElement = withMarking;
        }

        //Constructor append a birdmouth by free selected point a 3 planes
        public ParaBirdmouthEvent(AECNcNodeElement birdEle, PlanePN suppPlane1, PlanePN suppPlane2,
                                                                 PlanePN suppPlane3, bool withMarking)
        {
            // This constructor does not set supportingElement1 or supportingElement2.
            placeType = eBirdmouthPlaceType.eSupportingPlanes;
            birdMouthElement = birdEle;
            this.suppPlane1 = suppPlane1;
            this.suppPlane2 = suppPlane2;
            this.suppPlane3 = suppPlane3;

            withMarkingOnSupportingElement = withMarking;
        }

    }
}
