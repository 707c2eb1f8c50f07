/*
 * Builds the node for joint type 301 from one parallelogram solid rather than a brick. New_CNC
 * stores the length, width, depth, angle, bevel and splinter flag as parameters, then attaches the
 * solid with a reorienting rotation, a centring shift, a bevel tilt, a depth shift and a mirror on
 * RL. A thrown exception is logged and null is returned.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints
{
    /// <summary>
    /// NcTyp = 301
    /// </summary>
    public class ParaParalleloHousing : ParaBaseHouseLapJoints
    {
        public double dBevel = 30, dAngle = 60;

        public NcNode New_CNC()
        {
            try
            {
                NcNode m_CncStruct = CncBase.New_CNC();
                m_CncStruct.Name = "ParalleloHousing";
                m_CncStruct.Parameter.Add(new NcPara("RL", this.RL));
                m_CncStruct.Parameter.Add(new NcPara("L", this.dHouseLength));
                m_CncStruct.Parameter.Add(new NcPara("B", this.dWidth));
                m_CncStruct.Parameter.Add(new NcPara("T", this.dDepth));
                m_CncStruct.Parameter.Add(new NcPara("Wi", this.dAngle));
                m_CncStruct.Parameter.Add(new NcPara("Nei", this.dBevel));
                m_CncStruct.Parameter.Add(new NcPara("Arf", this.splinterFree));
                m_CncStruct.Typ = 301;
                m_CncStruct.RefPageTyp = this.refPage; //bottum referenced construction element

                // The width falls back to &DSize when B is zero, and &Wi is handed to the solid as
                // its angle.
                SolidParallelo parallelo = new SolidParallelo(m_CncStruct, "PARA", "&DSIZE", "&L", "&DSize*(&B==0)+&B", "&Wi");
                // This fixed 90/-90 rotation comes first, so the later shifts and the tilt act on
                // the already reoriented solid.
                parallelo.Movements.Add(new NcMovementRotationGRAD("0", "90", "-90"));
                parallelo.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "-0.5*&DSize"));
                parallelo.Movements.Add(new NcMovementRotationGRAD("0", "&Nei*(-1)", "0"));
                // The depth shift follows the -Nei tilt, so with the default bevel of 30 it moves
                // the solid after it has been tilted by -30.
                parallelo.Movements.Add(new NcMovementTranslation("0", "0", "&T"));

                parallelo.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));

                m_CncStruct.Solids.Add(parallelo);

                return m_CncStruct;
            }
            catch (System.Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, ex);
                return null;
            }
        }
    }
}
