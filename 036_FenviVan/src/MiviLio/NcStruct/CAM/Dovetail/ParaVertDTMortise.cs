/*
 * Builds the NC node for VertDTMortise. A child node, CNC_DIFF_1, unites two dovetail solids and
 * is marked eDiff, then is turned 90 about z, shifted, and optionally mirrored in y. The side
 * comes from bXin through the Lage parameter; no RL parameter is added here.
 */
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.Dovetail
{
    public class ParaVertDTMortise : ParaBaseDovetail
    {
        public double dBackCut = 0.01;
        /// <summary>
        /// Stored as Ver and used only as the child's final z shift.
        /// </summary>
        public double dAddDepth;
        /// <summary>
        /// true maps to Lage 0 (no y mirror), and false maps to Lage 1.
        /// </summary>
        public bool bXin = true;

        public Torvolio.CyNcStruct.NcNode New_CNC()
        {
            try
            {
                Torvolio.CyNcStruct.NcNode oNC = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
                oNC.Name = "VertDTMortise";

                NcNode oDiff = new NcNode(oNC);
                oDiff.Name = "CNC_DIFF_1";

                // The first dovetail uses DSize for both length and thickness and Radius1 at both
                // ends. The second is only Dicke thick and runs from Radius1 to Radius2.
                SolidDovetail oDoveTail = new SolidDovetail(oDiff, "DOVETAIL", "&DSize",
                                         "&Radius1", "&Radius1", "&Alpha", "&DSize","6*(&Absatz!=0)");
                // Places the first dovetail 0.003 above -0.5*DSize in z, while the second is
                // placed at 0.5*Dicke.
                oDoveTail.Movements.Add(new NcMovementTranslation("0", "0",
                                                  "-0.5*&DSize+0.003"));
                oDiff.Solids.Add(oDoveTail);

                SolidDovetail oDoveTail2 = new SolidDovetail(oDiff, "DOVETAIL", "&DSize",
                                        "&Radius1", "&Radius2", "&Alpha", "&Dicke", "6*(&Absatz!=0)");
                oDoveTail2.Movements.Add(new NcMovementTranslation("0", "0", "0.5*&Dicke"));

                oDoveTail2.BooleanOperation = eBooleanOperation.eUnion;
                oDiff.Solids.Add(oDoveTail2);

                //PARAMETER
                if (dDepth == 0) dDepth = 0.028;
                int lage = 1;
                if(bXin) lage = 0;

                oNC.Parameter.Add(new NcPara("Lage", lage));
                oNC.Parameter.Add(new NcPara("Abs", dBackCut));
                oNC.Parameter.Add(new NcPara("B", dWidth));
                oNC.Parameter.Add(new NcPara("Kon", dCone));
                oNC.Parameter.Add(new NcPara("Ver", dAddDepth));
                oNC.Parameter.Add(new NcPara("Tie", dDepth));

                oNC.Typ = 1703;
                oNC.RefPageTyp = refPage;

                oDiff.Parameter.Add(new NcPara("Radius1", 0, "0.5*&B"));
                oDiff.Parameter.Add(new NcPara("Radius2", 0, "0.5*&B+0.0075"));
                oDiff.Parameter.Add(new NcPara("Alpha", 0, "0.5*&Kon"));
                oDiff.Parameter.Add(new NcPara("Dicke", 0, "&Tie"));
                // Absatz only switches the last dovetail argument between 6 (nonzero) and 0.
                oDiff.Parameter.Add(new NcPara("Absatz", 0, "&Abs"));

                // The turn about z comes first, so the y shift that follows acts on the already
                // turned child.
                oDiff.Movements.Add(new NcMovementRotationGRAD("0", "0", "90"));
                // The y shift is 0.5*(DSize-WY)+Abs. For example, DSize 0.4, WY 0.2 and Abs 0.01
                // give 0.1+0.01 = 0.11.
                oDiff.Movements.Add(new NcMovementTranslation("0", "(0.5*(&DSize-&WY)+&Abs)", "&Ver"));
                oDiff.Movements.Add(new NcMovementMirrow("0", "&Lage", "0"));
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
