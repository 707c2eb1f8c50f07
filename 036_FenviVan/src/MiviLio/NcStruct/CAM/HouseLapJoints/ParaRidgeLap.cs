/*
 * Builds the node for joint type 1100 as a parent node with the parameters and a child node that
 * is marked minus and holds two bricks. The first brick is shifted by the house length, tilted by
 * the sum of the two pitches, mirrored in y by the location value and turned 180 for a nonzero RL.
 * The second brick is shifted by the back cut and turned the same way but marked minus inside the
 * child, so it takes volume away from the first. The child gets copies of the six parameters its
 * bricks reference. A thrown exception is logged and null is returned.
 */
using System;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;
using Torvolio.PrilaZo;

namespace FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints
{
    /// <summary>
    /// SolidTyp = 1100
    /// </summary>
    public class ParaRidgeLap : ParaBaseHouseLapJoints
    {
        public int iLocation = 0;  //0 = middle, 1 = side; 2 = middle
        public double dBevel = 30, dOppPitch = 30, dBackCut = 0.01, dDrillDia = 0.01;
        // Brick1 = Cut pentagon
        // Brick2 = Hidden areas between pentagon

        public NcNode New_CNC()
        {
            try
            {
                NcNode m_CncStruct = CncBase.New_CNC();
                m_CncStruct.Name = "RidgeLap"; //simplified name

                // Both bricks are attached to this child, not to the parent, so the child's
                // boolean mode applies to their combined result.
                NcNode ridgeDiff = new NcNode(m_CncStruct);
                ridgeDiff.Name = "CNC_DIFF_1";
                SolidBrick brick1 = new SolidBrick(ridgeDiff, "BRICK","&DSIZE","&DSIZE","&DSIZE");
                // The x shift of 0.5*&DSize-&HGs means the default HGs of 0.08 moves the brick
                // 0.08 less than half its size.
                brick1.Movements.Add(new NcMovementTranslation("0.5*&DSize-&HGs", "-0.5*&DSize", "0"));
                // The tilt is -90+&Nei+&NGs, so with the defaults Nei = 30 and NGs = 30 it comes
                // to -30.
                brick1.Movements.Add(new NcMovementRotationGRAD("0", "-90+&Nei+&NGs", "0"));
                // The y mirror is driven by &Lage, so location 0 leaves brick1 unmirrored and any
                // nonzero location mirrors it.
                brick1.Movements.Add(new NcMovementMirrow("0", "&Lage", "0"));
                // The turn is 180*&RL, so RL = 0 gives no turn and RL = 1 gives a half turn about
                // z.
                brick1.Movements.Add(new NcMovementRotationGRAD("0", "0", "180*&RL"));
                ridgeDiff.Solids.Add(brick1);
                
                SolidBrick brick2 = new SolidBrick(ridgeDiff, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
                // Unlike brick1, this brick is shifted by the back cut &RS and is never mirrored
                // by &Lage.
                brick2.Movements.Add(new NcMovementTranslation("0.5*&DSize-&RS", "0", "0"));
                brick2.Movements.Add(new NcMovementRotationGRAD("0", "-90+&Nei+&NGs", "0"));
                brick2.Movements.Add(new NcMovementRotationGRAD("0", "0", "180*&RL"));
                brick2.BooleanOperation = eBooleanOperation.minus;
                ridgeDiff.Solids.Add(brick2);

                m_CncStruct.Parameter.Add(new NcPara("RL", this.RL));
                m_CncStruct.Parameter.Add(new NcPara("Lage", this.iLocation));
                m_CncStruct.Parameter.Add(new NcPara("HGs", this.dHouseLength));

                m_CncStruct.Parameter.Add(new NcPara("Nei", this.dBevel));

                m_CncStruct.Parameter.Add(new NcPara("NGs", this.dOppPitch));
                m_CncStruct.Parameter.Add(new NcPara("RS", this.dBackCut));
                m_CncStruct.Parameter.Add(new NcPara("Boh", this.dDrillDia));
                m_CncStruct.Parameter.Add(new NcPara("Arf", this.splinterFree));

                m_CncStruct.Typ = 1100;
                m_CncStruct.RefPageTyp = this.refPage; //bottum referenced construction element

                // Each child parameter is a pass-through expression of the parent value with the
                // same name, starting from 0.
                ridgeDiff.Parameter.Add(new NcPara("RL", 0, "&RL"));
                ridgeDiff.Parameter.Add(new NcPara("Lage", 0, "&Lage"));
                ridgeDiff.Parameter.Add(new NcPara("HGs", 0, "&HGs"));

                ridgeDiff.Parameter.Add(new NcPara("Nei", 0, "&Nei"));

                ridgeDiff.Parameter.Add(new NcPara("NGs", 0, "&NGs"));
                ridgeDiff.Parameter.Add(new NcPara("RS", 0, "&RS"));
                // The child itself is marked minus, so the combined brick shape is taken away from
                // the workpiece.
                ridgeDiff.BooleanOperation = eBooleanOperation.minus;

                m_CncStruct.Clients.Add(ridgeDiff);

                return m_CncStruct;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }
    }
}
