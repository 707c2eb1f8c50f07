/*
 * Pairs a beam produced by a separation cut with the element it was cut from. CutObjects groups
 * these pairs by that element, and the first pair of each group takes over the original.
 */
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa;
using FenviVan.MelvaTix.Elements.Beams;

namespace FenviVan.MelvaTix.Elements.Beams
{
    public class SeperatedNcBeam
    {
        #region fields
        public AECNcNodeElement theNewElement;
        /// <summary>
        /// Used as the grouping key in CutObjects, compared with Equals.
        /// </summary>
        public AECElement theSeperatedElement;
        #endregion

        #region constructors
        public SeperatedNcBeam(AECNcNodeElement theNewElement, AECElement theSeperatedElement)
        {
            this.theNewElement = theNewElement;
            this.theSeperatedElement = theSeperatedElement;
        }
        #endregion
    }
}
