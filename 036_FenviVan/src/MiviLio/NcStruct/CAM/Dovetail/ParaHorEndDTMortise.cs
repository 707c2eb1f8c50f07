/*
 * Builds the NC node for a dovetail mortise. A child node, CNC_DIFF_1, combines a cube of size
 * DSIZE with two united dovetail solids and is marked eDiff. A chain of movements then turns and
 * places it. The root node carries the inherited and local fields as parameters (RL, Wi, B, Abs,
 * Kon, Ver, Tie). The child maps these to Radius1, Radius2, Alpha, Dicke, Absatz and Ver for the
 * solids.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.Dovetail
{
    public class ParaHorEndDTMortise : ParaBaseDovetail
    {
        public double dAngle = 50;
        public double dBackCut = 0.01;
        /// <summary>
        /// Stored as Ver. It offsets the cube and the first dovetail down, and the whole child up.
        /// </summary>
        public double dAddDepth;

        public Torvolio.CyNcStruct.NcNode New_CNC()
        {
            try
            {
                Torvolio.CyNcStruct.NcNode oNC = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
                oNC.Name = "HorEndDTMortise";

                NcNode oDiff = new NcNode(oNC);
                oDiff.Name = "CNC_DIFF_1";

                SolidBrick oBrick = new SolidBrick(oDiff, "BRICK", "&DSIZE", "&DSIZE",
                                                                          "&DSIZE");
                // The cube and the first dovetail both carry -Ver, while the second dovetail does
                // not. If the child's movements act after those of its solids, the child's +Ver
                // shift cancels this for those two, and only the second dovetail moves by Ver.
                oBrick.Movements.Add(new NcMovementTranslation("0", "0", "-0.5*&DSize-&Ver"));
                oDiff.Solids.Add(oBrick);

                SolidDovetail oDoveTail = new SolidDovetail(oDiff, "DOVETAIL", "0.5*&DSize",
                                                   "&Radius1", "&Radius1", "&Alpha", "&Dicke", "6*(&Absatz!=0)");
                oDoveTail.Movements.Add(new NcMovementTranslation("0", "0", "0.5*&Dicke-&Ver"));

                oDoveTail.BooleanOperation = eBooleanOperation.eUnion;
                oDiff.Solids.Add(oDoveTail);

                SolidDovetail oDoveTail2 = new SolidDovetail(oDiff, "DOVETAIL", "0.5*&DSize",
                                            "&Radius1", "&Radius2", "&Alpha", "&Dicke","6*(&Absatz!=0)");
                oDoveTail2.Movements.Add(new NcMovementTranslation("0", "0", "0.5*&Dicke"));

                oDoveTail2.BooleanOperation = eBooleanOperation.eUnion;
                oDiff.Solids.Add(oDoveTail2);

                //PARAMETER
                if (dDepth == 0) dDepth = 0.028;
                oNC.Parameter.Add(new NcPara("RL", RL));
                oNC.Parameter.Add(new NcPara("Wi", dAngle));
                oNC.Parameter.Add(new NcPara("B", dWidth));
                oNC.Parameter.Add(new NcPara("Abs", dBackCut));
                oNC.Parameter.Add(new NcPara("Kon", dCone));
                oNC.Parameter.Add(new NcPara("Ver", dAddDepth));
                oNC.Parameter.Add(new NcPara("Tie", dDepth));

                oNC.Typ = 1704;
                oNC.RefPageTyp = refPage;

                oDiff.Parameter.Add(new NcPara("Radius1", 0, "0.5*&B"));
                // Radius2 is 0.0075 larger than Radius1. For example, dWidth 0.04 gives Radius1
                // 0.02 and Radius2 0.0275.
                oDiff.Parameter.Add(new NcPara("Radius2", 0, "0.5*&B+0.0075"));
                // Alpha is half of Kon, which comes from dCone.
                oDiff.Parameter.Add(new NcPara("Alpha", 0, "0.5*&Kon"));
                oDiff.Parameter.Add(new NcPara("Dicke", 0, "&Tie"));
                oDiff.Parameter.Add(new NcPara("Absatz", 0, "&Abs"));
                oDiff.Parameter.Add(new NcPara("Ver", 0, "&Ver"));

                // Shifts in x by -0.25*DSize-Abs, so a larger dBackCut moves the mortise further
                // along negative x before the rotations.
                oDiff.Movements.Add(new NcMovementTranslation("-0.25*&DSize-&Abs", "0", "&Ver"));
                // This rotation and the next are both about y, so together they turn by Wi-180.
                // With the default dAngle 50, that is -90 + (50-90) = -130.
                oDiff.Movements.Add(new NcMovementRotationGRAD("0", "-90", "0"));
                oDiff.Movements.Add(new NcMovementRotationGRAD("0", "&Wi-90", "0"));
                oDiff.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));
                // Unlike the birdmouths and VerDovetail, this mirror is on when RL is 0 and off
                // for any other RL.
                oDiff.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
                oDiff.BooleanOperation = eBooleanOperation.eDiff;

                oNC.Clients.Add(oDiff);
                return oNC;
            }
            catch (System.Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, ex);
                return null;
            }
        }

    }

}
