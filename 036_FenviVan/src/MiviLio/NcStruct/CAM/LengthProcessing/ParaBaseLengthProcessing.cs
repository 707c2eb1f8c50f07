/*
 * Holds the settings shared by length-processing classes: the position lives in the inherited
 * locPt, and the fields give a default depth, processing length and side.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;

namespace FenviVan.MiviLio.NcStruct.CAM.LengthProcessing
{
    public class ParaBaseLengthProcessing : CncBasePara
    {
        public double Length { get { return this.locPt.x; } set { this.locPt.x = value; } }

        /// <summary>
        /// y-position based on zero point of the stock
        /// </summary>
        public double crossY { get { return this.locPt.y; } set { this.locPt.y = value; } }
        public double crossZ { get { return this.locPt.z; } set { this.locPt.z = value; } }
        public double dDepth = 0.1;
        public double dProcessingLength = 1.0;
        public int RL;
    }
}
