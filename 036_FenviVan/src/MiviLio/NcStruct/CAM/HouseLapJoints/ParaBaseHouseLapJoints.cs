/*
 * Holds the settings shared by the housing and lap joint classes that derive from it: the position
 * lives in the inherited locPt, and the other fields become the named parameters each subclass
 * writes into its node.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints
{
    public class ParaBaseHouseLapJoints : CncBasePara
    {
        public eRefPageTyp refPage = eRefPageTyp.BOTTOM;
        public double Length { get { return this.locPt.x; } set { this.locPt.x = value; } }

        /// <summary>
        /// y-position based on zero point of the stock
        /// </summary>
        public double crossY { get { return this.locPt.y; } set { this.locPt.y = value; } }
        public double crossZ { get { return this.locPt.z; } set { this.locPt.z = value; } }
        public double dWidth = 0.03, dDepth = 0.04;

        public double dHouseLength = 0.08;
        public int RL;//0 = right; 1 = left
        public int splinterFree;
    }
}
