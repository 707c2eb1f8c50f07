/*
 * Builds the node for joint type 300, a seat cut made by one brick that is tilted by a bevel and
 * raised by a depth. New_CNC stores the length, width, both depths, bevel and splinter flag as
 * parameters, then attaches the brick with its movements. A thrown exception is logged and null is
 * returned, so callers must handle a missing node.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints
{
    /// <summary>
    /// SolidTyp = 300
    /// </summary>
    public class ParaHouseSeatCut : ParaBaseHouseLapJoints
    {
        public double dBevel = 30, dDepth1 = 0.04, dDepth2 = 0.03;

        public NcNode New_CNC()
        {
            try
            {
                NcNode m_CncStruct = CncBase.New_CNC();
                m_CncStruct.Name = "HouseSeatCut"; //simplified name
                m_CncStruct.Parameter.Add(new NcPara("RL", this.RL));
                m_CncStruct.Parameter.Add(new NcPara("L", this.dHouseLength));
                m_CncStruct.Parameter.Add(new NcPara("B", this.dWidth));
                m_CncStruct.Parameter.Add(new NcPara("T1", this.dDepth1));
                m_CncStruct.Parameter.Add(new NcPara("T2", this.dDepth2));
                m_CncStruct.Parameter.Add(new NcPara("Nei", this.dBevel));
                m_CncStruct.Parameter.Add(new NcPara("Arf", this.splinterFree));
                m_CncStruct.Typ = 300;
                m_CncStruct.RefPageTyp = this.refPage; //bottum referenced construction element

                // The width falls back to &DSize when B is zero; with the default dWidth of 0.03
                // the brick is 0.03 wide.
                SolidBrick brick = new SolidBrick(m_CncStruct, "BRICK","&L","(&DSize*(&B==0)+&B)","&DSIZE");
                brick.Movements.Add(new NcMovementTranslation("-0.5*&L","-0.5*&WY","-0.5*&DSize"));
                // The bevel is applied negated, so the default Nei = 30 tilts the brick by -30
                // about y.
                brick.Movements.Add(new NcMovementRotationGRAD("0", "&Nei*(-1)", "0"));
                // This lift comes after the tilt, so &T1 moves the tilted brick straight along z.
                brick.Movements.Add(new NcMovementTranslation("0", "0", "&T1"));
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
