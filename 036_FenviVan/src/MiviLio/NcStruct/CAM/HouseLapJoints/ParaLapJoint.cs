/*
 * Builds the node for joint type 302, a lap cut made by one brick that is tipped about x by an
 * angle and then raised. New_CNC stores the length, both depths, the angle and the splinter flag
 * as parameters and attaches the brick. A thrown exception is logged and null is returned.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints
{
    /// <summary>
    /// SolidTyp == 302
    /// </summary>
    public class ParaLapJoint : ParaBaseHouseLapJoints
    {
        public double dDepth1 = 0.04, dDepth2 = 0.03, dAngle = 10;

        public NcNode New_CNC()
        {
            try
            {
                NcNode m_CncStruct = CncBase.New_CNC();
                m_CncStruct.Name = "LapJoint";
                m_CncStruct.Parameter.Add(new NcPara("RL", this.RL));
                m_CncStruct.Parameter.Add(new NcPara("L", this.dHouseLength));
                m_CncStruct.Parameter.Add(new NcPara("T1", this.dDepth1));
                m_CncStruct.Parameter.Add(new NcPara("T2", this.dDepth2));
                m_CncStruct.Parameter.Add(new NcPara("Wi", this.dAngle));
                m_CncStruct.Parameter.Add(new NcPara("Arf", this.splinterFree));
                m_CncStruct.Typ = 302;
                m_CncStruct.RefPageTyp = this.refPage; //bottum referenced construction element

                SolidBrick brick = new SolidBrick(m_CncStruct, "BRICK","&L","&DSize", "&DSIZE");
                brick.Movements.Add(new NcMovementTranslation("-0.5*&L", "0", "-0.5*&DSize"));
                // The tip is about x and negated, so the default Wi = 10 turns the brick by -10.
                brick.Movements.Add(new NcMovementRotationGRAD("-&Wi", "0", "0"));
                // The y offset here is +0.5*&WY, where most of the other joints use -0.5*&WY, and
                // the z shift uses &T2.
                brick.Movements.Add(new NcMovementTranslation("0", "0.5*&WY", "&T2"));
                brick.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));

                m_CncStruct.Solids.Add(brick);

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
