/*
 * Builds the NC node for VerDovetail. A child node, CNC_DIFF_1, holds a cube of size DSIZE from
 * which a dovetail solid is subtracted, and the child as a whole is marked eDiff. Tenon length,
 * depth, width, back cut, angle and cone go into root parameters. The child turns these into
 * Laenge, Dicke, Radius1, Radius2 and Alpha, and its movements place the shape using Tie, ZL, Wi,
 * WY, Abs and RL.
 */
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.Dovetail
{
    public class ParaVerDovetail : ParaBaseDovetail
    {
        public double dAngle = 60;
        public double dBackCut = 0.01;

        public Torvolio.CyNcStruct.NcNode New_CNC()
        {
            try
            {
                Torvolio.CyNcStruct.NcNode oNC = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
                oNC.Name = "VerDovetail";

                NcNode oDiff = new NcNode(oNC);
                oDiff.Name = "CNC_DIFF_1";

                SolidBrick oBrick = new SolidBrick(oDiff, "BRICK", "&DSIZE", "&DSIZE",
                                                                          "&DSIZE");
                // The cube's z shift depends on Dicke, so a deeper dovetail moves the cube down.
                oBrick.Movements.Add(new NcMovementTranslation("0", "0", "0.5*(&DSize-&Dicke)"));
                oDiff.Solids.Add(oBrick);

                // The length is ZL when set, otherwise 0.5*DSize. For example, ZL 0 and DSize 0.4
                // give 0+0.5*0.4*1 = 0.2.
                SolidDovetail oDoveTail = new SolidDovetail(oDiff, "DOVETAIL", 
                                                        "&Laenge+0.5*&DSize*(&Laenge==0)",
                                    "&Radius1", "&Radius2", "&Alpha", "&Dicke","6");

                oDoveTail.BooleanOperation = eBooleanOperation.eDiff;
                oDiff.Solids.Add(oDoveTail);

                //PARAMETER
                if (dDepth == 0) dDepth = 0.028;
                oNC.Parameter.Add(new NcPara("RL", RL));
                oNC.Parameter.Add(new NcPara("B", dWidth));
                oNC.Parameter.Add(new NcPara("Tie", dDepth));
                oNC.Parameter.Add(new NcPara("ZL", dTenLength));
                oNC.Parameter.Add(new NcPara("Abs", dBackCut));
                oNC.Parameter.Add(new NcPara("Wi", dAngle));
                oNC.Parameter.Add(new NcPara("Kon", dCone));

                oNC.Typ = 1701;
                oNC.RefPageTyp = refPage;

                oDiff.Parameter.Add(new NcPara("Radius1", 0, "0.5*&B"));
                oDiff.Parameter.Add(new NcPara("Radius2", 0, "0.5*&B+0.0075"));
                oDiff.Parameter.Add(new NcPara("Alpha", 0, "0.5*&Kon"));
                oDiff.Parameter.Add(new NcPara("Laenge", 0, "&ZL"));
                // Falls back to 0.028 when Tie is 0, the same value used for dDepth above.
                oDiff.Parameter.Add(new NcPara("Dicke", 0, "&Tie+0.028*(&Tie==0)"));

                oDiff.Movements.Add(new NcMovementRotationGRAD("0", "-90", "0"));
                // The z shift is half of the dovetail length chosen above: 0.5*ZL, or 0.25*DSize
                // (half of 0.5*DSize) when ZL is 0.
                oDiff.Movements.Add(new NcMovementTranslation("0.5*&Tie+1.4*(&Tie==0)", "0",
                                         "(0.5*&ZL)+0.25*&DSize*(&ZL==0)"));
                // Rotates about z by Wi-90. The default dAngle 60 gives -30, and an angle of 90
                // gives no turn.
                oDiff.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Wi-90"));
                oDiff.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "&Abs"));
                // Mirrors in x when RL is nonzero.
                oDiff.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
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
