/*
 * Builds the NC node for a hip rafter birdmouth. The root node holds the fields as named
 * parameters. A child node, CNC_DIFF_1, holds two parallelepipeds, the second subtracted from the
 * first, and the child itself is marked eDiff. The child defines short names (L, L2, B, Wi, Grw)
 * as expressions over the root parameters. A chain of movements then places the combined shape.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.Birdmouths
{
    public class ParaHipRafterBrdMth : ParaBaseBirdmouth
    {
        public int location;

        /// <summary>
        /// Stored as Nei, the same name the simple birdmouth uses for its angle field.
        /// </summary>
        public double bevel = 30;
        public double angle = 45;
        public double purlinAngle = 90;
        public double hipHeight = 0.22;
        public double verticalDepth = 0.19;

        public NcNode New_CNC()
        {
            try
            {
                NcNode oNC = CncBase.New_CNC();
                oNC.Name = "HipRafterBrdMth";

                // The child is attached to the root only through oNC.Clients.Add, just before
                // returning, after its solids, parameters and movements are set.
                NcNode oDiff = new NcNode(oNC);
                oDiff.Name = "CNC_DIFF_1";

                SolidParallelo oBrick = new SolidParallelo(oDiff, "PARA", "&L", "&L", "&L", "&Wi");
                oBrick.Movements.Add(new NcMovementTranslation("0.5*&L", "(&L*0.5)/tan(&Wi)", "0.5*&L"));
                oBrick.Movements.Add(new NcMovementRotationGRAD("0", "-90", "90-0.5*&Wi"));
                oDiff.Solids.Add(oBrick);

                // Reading a comparison as 1 or 0, the first size is L2*(B!=0). With purlinWidth 0,
                // B is 0, so this size is 0 and the cut has no extent. Otherwise it is L2, that is
                // DSIZE+0.1.
                SolidParallelo oCut = new SolidParallelo(oDiff, "PARA", "&L2*(&B!=0)", "&L2", "&L2", "&Wi");
                oCut.Movements.Add(new NcMovementTranslation("0.5*&L2", "(&L2*0.5)/tan(&Wi)", "0.5*&L2"));
                oCut.Movements.Add(new NcMovementRotationGRAD("0", "-90", "90-0.5*&Wi"));
                // The cut gets the same placement as the first parallelepiped, plus an x offset of
                // B/COS(90-0.5*Wi). That offset grows with the purlin width B.
                oCut.Movements.Add(new NcMovementTranslation("&B/COS(90-0.5*&Wi)", "0", "0"));
                oCut.BooleanOperation = eBooleanOperation.eDiff;
                oDiff.Solids.Add(oCut);

                //PARAMETER
                oNC.Parameter.Add(new NcPara("RL", RL));
                oNC.Parameter.Add(new NcPara("Loc", location));
                oNC.Parameter.Add(new NcPara("Nei", bevel));
                oNC.Parameter.Add(new NcPara("Grw", angle));
                oNC.Parameter.Add(new NcPara("Hgl", hipHeight));
                oNC.Parameter.Add(new NcPara("Obh", verticalDepth));
                oNC.Parameter.Add(new NcPara("PfB", purlinWidth));
                oNC.Parameter.Add(new NcPara("PfW", purlinAngle));
                // reliefCut is passed on as Fre only by this class among the birdmouths shown.
                oNC.Parameter.Add(new NcPara("Fre", reliefCut));
                oNC.Parameter.Add(new NcPara("Arf", splinterFree));

                oNC.Typ = 2031;
                oNC.RefPageTyp = refPage;

                // These child parameters take their values from the root names DSIZE, PfB, PfW and
                // GrW. L2 is always 0.1 larger than L.
                oDiff.Parameter.Add(new NcPara("L", 0, "&DSIZE"));
                oDiff.Parameter.Add(new NcPara("L2", 0, "&DSIZE+0.1"));
                oDiff.Parameter.Add(new NcPara("B", 0, "&PfB"));
                oDiff.Parameter.Add(new NcPara("Wi", 0, "&PfW"));
                oDiff.Parameter.Add(new NcPara("Grw", 0, "&GrW"));

                // Lowers the shape by verticalDepth (Obh) before any rotation, so this drop is
                // measured in the unrotated frame.
                oDiff.Movements.Add(new NcMovementTranslation("0", "0", "-&Obh"));
                // With angle 45 and purlinAngle 90 (the defaults), and Grw taking the value of
                // angle, this rotation is 45-0.5*90 = 0.
                oDiff.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Grw-0.5*&PfW"));
                // Mirrors in y only when location is 0; any other location leaves the shape
                // unmirrored.
                oDiff.Movements.Add(new NcMovementMirrow("0", "&Loc==0", "0"));
                oDiff.Movements.Add(new NcMovementRotationGRAD("0", "-&Nei", "0"));
                // RL switches the x mirror here and the y mirror on the next line together.
                oDiff.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
                oDiff.Movements.Add(new NcMovementMirrow("0", "&RL", "0"));
                // As the last movement, this shift by -0.5*WY in y and &HGl in z acts after all
                // rotations and mirrors.
                oDiff.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "&HGl"));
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
