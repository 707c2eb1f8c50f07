/*
 * Holds the parameters shared by the birdmouth features. The subclasses' New_CNC copies the int
 * fields and purlinWidth into named NcPara values. Length, crossY and crossZ read and write the
 * inherited locPt directly.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.Birdmouths
{
    public class ParaBaseBirdmouth : CncBasePara
    {
        public int RL;
        public int withDill;
        public int splinterFree;
        public int reliefCut;

        public double purlinWidth;

        /// <summary>
        /// Length shares storage with locPt.x, so setting it moves the location point and reading
        /// it returns locPt.x.
        /// </summary>
        public double Length
        {
            get { return locPt.x; }
            set { locPt.x = value; }
        }

        public double crossY
        {
            get { return locPt.y; }
            set { locPt.y = value; }
        }

        public double crossZ
        {
            get { return locPt.z; }
            set { locPt.z = value; }
        }

        /// <summary>
        /// Each New_CNC shown copies this value to the node's RefPageTyp.
        /// </summary>
        public eRefPageTyp refPage = eRefPageTyp.eBeam;

      }
}
