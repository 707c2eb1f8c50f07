/*
 * Builds the NC node for a blocking groove. The public fields are copied into named parameters on
 * a root node. A child cutter node holds up to two bricks whose sizes and placements are formula
 * strings over those names. iGrvSide and iGrvOpp decide which bricks exist at build time, and the
 * formulas read the same values back as NBs and NGs. The cutter is marked as a difference and
 * attached to root, which is returned, or null after a logged failure.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.BlockingGroove
{
    //==========================================================================
    public class ParaBlockingGroove : Torvolio.CyNcStruct.CAM.CncBasePara
    {
        /// <summary>
        /// Passed on as RL and used as the first argument of each brick's mirror movement.
        /// </summary>
        public int RL;
        public int iGrvSide = 1;
        public int iGrvOpp = 1;
        /// <summary>
        /// Reaches both bricks as Wi and is applied through "&amp;Wi*-1", so the default 25 becomes
        /// a Z rotation of -25.
        /// </summary>
        public double dAngle = 25;
        public double dBevel;
        public double dDepth = 15;
        public double dWidth = 20;
        //-------------------------------------------------------------
        public double Length
        {
            // Length, crossY and crossZ are views onto the inherited locPt, so setting Length is
            // the same as setting locPt.x.
            get { return locPt.x; }
            set { locPt.x = value; }
        }
        public double crossY
        {
            get { return locPt.y; }
            set { locPt.y = value; }
        }
        public double crossZ
        {
            get { return locPt.z; }
            set { locPt.z = value; }
        }
        //-------------------------------------------------------------
        public Torvolio.CyNcStruct.eRefPageTyp refPage = Torvolio.CyNcStruct.eRefPageTyp.Cross;
        //--------------------------------------------------------------
        public NcNode New_CNC()
        {
            try
            {
                // The base helper supplies the root; the parameter names added below must match
                // the & references used in the formulas.
                NcNode root = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
                //------------------------------------------------------------
                root.Name = "BlockingGroove";
                root.Parameter.Add(new NcPara("RL", RL, null));
                root.Parameter.Add(new NcPara("NBs", iGrvSide, null));
                root.Parameter.Add(new NcPara("NGs", iGrvOpp, null));
                root.Parameter.Add(new NcPara("Wi", dAngle, null));
                root.Parameter.Add(new NcPara("Nei", dBevel, null));
                root.Parameter.Add(new NcPara("T", dDepth, null));
                root.Parameter.Add(new NcPara("B", dWidth, null));
                //------------------------------------------------------------
                root.Typ = (int)Torvolio.CyNcStruct.NcNodeTypes.CNCMachineTyp.eBLOCKING_GROOVE;
                root.RefPageTyp = refPage;
                //------------------------------------------------------------
                NcNode cutt = new NcNode(root);
                cutt.Name = "CNC_DIFF_1";
                //------------------------------------------------------------
                if (iGrvSide == 1)
                {
                    // Brick sized B by DSIZE by DSIZE. Its movements run in list order: shift back
                    // half of B in X and start half a DSize down, mirror by RL, tilt about Y by
                    // Nei, turn about Z by -Wi, then shift by half of WY in Y and up by T.
                    SolidBrick solid_1 = new SolidBrick(cutt, "BRICK", "&B", "&DSIZE", "&DSIZE");
                    solid_1.Movements.Add(new NcMovementTranslation("-0.5*&B", "0", "-0.5*&DSize"));
                    solid_1.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
                    solid_1.Movements.Add(new NcMovementRotationGRAD("0", "&Nei", "0"));
                    solid_1.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Wi*-1"));
                    solid_1.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "&T"));
                    // Adds -DSize to Z only when NBs evaluates to 0; with NBs equal to 1, the
                    // value that caused this brick to be built, the term is zero.
                    solid_1.Movements.Add(new NcMovementTranslation("0", "0", "-&DSize*(&NBs==0)"));
                    cutt.Solids.Add(solid_1);
                }
                //------------------------------------------------------------
                if (iGrvOpp == 1)
                {
                    // Same brick, but it starts half a DSize up, tilts by -Nei, is raised by HZ
                    // before the Z turn and is lowered by T, which places it opposite the first.
                    SolidBrick solid_2 = new SolidBrick(cutt, "BRICK", "&B", "&DSIZE", "&DSIZE");
                    solid_2.Movements.Add(new NcMovementTranslation("-0.5*&B", "0", "0.5*&DSize"));
                    solid_2.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
                    solid_2.Movements.Add(new NcMovementRotationGRAD("0", "-&Nei", "0"));
                    solid_2.Movements.Add(new NcMovementTranslation("0", "0", "&HZ"));
                    solid_2.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Wi*-1"));
                    solid_2.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "-&T"));
                    // Counterpart of the NBs term above: adds +DSize to Z only when NGs evaluates
                    // to 0.
                    solid_2.Movements.Add(new NcMovementTranslation("0", "0", "&DSize*(&NGs==0)"));
                    // Union joins this brick to the first so that the pair forms one cutter body;
                    // the first brick keeps the type's default operation.
                    solid_2.BooleanOperation = eBooleanOperation.eUnion;
                    cutt.Solids.Add(solid_2);
                }
                //-----------------------------------------------------------------
                cutt.Parameter.Add(new NcPara("RL", 0.0, "&RL"));
                cutt.Parameter.Add(new NcPara("NBs", 0.0, "&NBs"));
                cutt.Parameter.Add(new NcPara("NGs", 0.0, "&NGs"));
                cutt.Parameter.Add(new NcPara("Wi", 0.0, "&Wi"));
                cutt.Parameter.Add(new NcPara("Nei", 0.0, "&Nei"));
                cutt.Parameter.Add(new NcPara("T", 0.0, "&T"));
                cutt.Parameter.Add(new NcPara("B", 0.0, "&B"));
                cutt.Parameter.Add(new NcPara("WY", 0.0, "&WY"));
                cutt.Parameter.Add(new NcPara("HZ", 0.0, "&HZ"));
                // Difference marks the cutter's bodies as material removed rather than added.
                cutt.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.eDifference;
                //------------------------------------------------------------
                root.Clients.Add(cutt);
                //------------------------------------------------------------
                return root;
            }
            catch (System.Exception ex) { Torvolio.PrilaZo.Logging.Log(this, ex); return null; }
        }
    }
}
