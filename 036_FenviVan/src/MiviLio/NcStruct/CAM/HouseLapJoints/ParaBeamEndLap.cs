/*
 * Builds the node for joint type 304 from the inherited settings plus an angle and a relief flag.
 * New_CNC takes a fresh node from CncBase.New_CNC, stores each field under a short parameter name,
 * and attaches one brick whose size and movements are string expressions over those names. A
 * thrown exception is logged and the method returns null, so callers have to check the result.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints
{
    /// <summary>
    /// SolidTyp = 304
    /// </summary>
    public class ParaBeamEndLap : ParaBaseHouseLapJoints
    {
        public double dAngle = 60;
        public int iTool = 0;
        public int reliefCut = 0;

        public NcNode New_CNC()
        {
            try
            {
                NcNode m_CncStruct = CncBase.New_CNC();
                m_CncStruct.Name = "BeamEndLap";//simplified name
                m_CncStruct.Parameter.Add(new NcPara("RL", this.RL));
                m_CncStruct.Parameter.Add(new NcPara("L", this.dHouseLength));
                m_CncStruct.Parameter.Add(new NcPara("B", this.dWidth));
                m_CncStruct.Parameter.Add(new NcPara("T", this.dDepth));
                m_CncStruct.Parameter.Add(new NcPara("Wi", this.dAngle));
                m_CncStruct.Parameter.Add(new NcPara("Arf", this.splinterFree));
                m_CncStruct.Parameter.Add(new NcPara("Frei", this.reliefCut));
                m_CncStruct.Typ = 304;
                m_CncStruct.RefPageTyp = this.refPage; //bottum referenced construction element

                // An extent written as &DSize*(&X==0)+&X falls back to &DSize when that parameter
                // is zero. With L = 0.08 the term is 0 + 0.08 = 0.08; with L = 0 it is &DSize.
                SolidBrick brick = new SolidBrick(m_CncStruct, "BRICK", "&DSize", "&DSize*(&L==0)+&L", "&DSize*(&B==0)+&B");
                brick.Movements.Add(new NcMovementTranslation("-&DSize*0.5", "0", "0"));
                brick.Movements.Add(new NcMovementTranslation("&T", "0", "0"));
                // The z rotation is the complement of the angle, so the default Wi = 60 turns the
                // brick by 30.
                brick.Movements.Add(new NcMovementRotationGRAD("0", "0", "(90-&Wi)"));
                brick.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));
                // This mirror is gated on (&RL==0), so it acts when RL is 0, while the other
                // joints in this folder pass &RL directly.
                brick.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));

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
