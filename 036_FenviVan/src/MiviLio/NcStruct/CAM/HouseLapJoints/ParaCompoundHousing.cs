/*
 * Builds the node for joint type 306, a housing cut that is tilted about two axes and then turned
 * by an angle. New_CNC stores the length, the angle, both bevels and the splinter flag as
 * parameters, then attaches one brick of length &L whose movements centre it, apply the three
 * rotations, offset it in y and mirror it when RL is set. A thrown exception is logged and null is
 * returned.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;


namespace FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints
{
    /// <summary>
    /// SolidTyp == 306
    /// </summary>
    public class ParaCompoundHousing : ParaBaseHouseLapJoints
    {
        public double dBevel1 = 30, dBevel2 = 30, dAngle = 60;

        public NcNode New_CNC()
        {
            try
            {
                NcNode m_CncStruct = CncBase.New_CNC();
                m_CncStruct.Name = "CompoundHousing";
                m_CncStruct.Parameter.Add(new NcPara("RL", this.RL));
                m_CncStruct.Parameter.Add(new NcPara("L", this.dHouseLength));
                m_CncStruct.Parameter.Add(new NcPara("Wi", this.dAngle));
                m_CncStruct.Parameter.Add(new NcPara("Nei", this.dBevel1));
                m_CncStruct.Parameter.Add(new NcPara("KippWi", this.dBevel2));
                m_CncStruct.Parameter.Add(new NcPara("Arf", this.splinterFree));
                m_CncStruct.Typ = 306;
                m_CncStruct.RefPageTyp = this.refPage; //bottum referenced construction element

                SolidBrick brick = new SolidBrick(m_CncStruct, "BRICK","&L","&DSize", "&DSIZE");
                // Shifting by half of each extent centres the brick on the origin, so the
                // rotations that follow pivot about its middle.
                brick.Movements.Add(new NcMovementTranslation("-0.5*&L", "-0.5*&WY", "-0.5*&DSize"));
                brick.Movements.Add(new NcMovementRotationGRAD("0", "&KippWi*-1", "0"));
                brick.Movements.Add(new NcMovementRotationGRAD("&Nei*-1", "0", "0"));
                // Wi enters as 90-&Wi, so the default 60 gives a 30 turn about z, and Wi = 90
                // gives none.
                brick.Movements.Add(new NcMovementRotationGRAD("0", "0", "90-&Wi"));
                brick.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));
                // Mirroring is driven by &RL itself, so a nonzero RL mirrors and 0 leaves the
                // brick as placed.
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
