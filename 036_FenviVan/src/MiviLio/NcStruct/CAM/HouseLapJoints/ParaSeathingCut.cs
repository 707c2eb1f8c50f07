/*
 * Builds the node for joint type 303, the simplest cut in this folder: it stores only the length,
 * depth, side and splinter flag, and adds one brick that is centred in x, raised by the depth and
 * mirrored on RL. A thrown exception is logged and null is returned.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints
{
    /// <summary>
    /// SolidTyp = 303
    /// </summary>
    public class ParaSeathingCut : ParaBaseHouseLapJoints
    {
        public NcNode New_CNC()
        {
            try
            {
                NcNode m_CncStruct = CncBase.New_CNC();
                m_CncStruct.Name = "SeathingCut";//simplified name
                m_CncStruct.Parameter.Add(new NcPara("RL", this.RL));
                m_CncStruct.Parameter.Add(new NcPara("L", this.dHouseLength));
                m_CncStruct.Parameter.Add(new NcPara("T", this.dDepth));
                m_CncStruct.Parameter.Add(new NcPara("Arf", this.splinterFree));
                m_CncStruct.Typ = 303;
                m_CncStruct.RefPageTyp = this.refPage; //bottum referenced construction element

                SolidBrick brick = new SolidBrick(m_CncStruct, "BRICK","&L","&DSize", "&DSIZE");
                // The z offset is -0.5*&DSize+&T, so with the default dDepth of 0.04 the brick
                // sits 0.04 above its centred position.
                brick.Movements.Add(new NcMovementTranslation("-0.5*&L", "0", "-0.5*&DSize+&T"));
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
