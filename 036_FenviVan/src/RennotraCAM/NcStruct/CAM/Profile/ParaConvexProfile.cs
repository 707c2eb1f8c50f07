/*
 * Builds the NC node for a convex profile. A child cutter holds a DSIZE cube with a cylinder of
 * radius Radius taken out of it. The whole cutter is then moved by the radius, back cut and depth,
 * and mirrored by RL. ParaBaseProfile supplies the shared fields and the locPt views. The cutter
 * is marked as a difference and attached to root; on failure the exception is logged and null is
 * returned.
 */
using System;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.Profile
{
    //==================================================================================
    public class ParaConvexProfile : ParaBaseProfile
    {
        //-----------------------------------------------------------------------------------
        public NcNode New_CNC()
        {
            try
            {
                NcNode root = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
                root.Name = "ConvexProfile";

                NcNode cutt = new NcNode(root);
                cutt.Name = "CNC_DIFF_1";
                //------------------------------------------------------------
                SolidBrick solid = new SolidBrick(cutt, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
                //------------------------------------------------------------
                solid.Movements.Add(new NcMovementTranslation("0.5*&DSize", "0", "-0.5*&DSIZE"));
                cutt.Solids.Add(solid);
                //------------------------------------------------------------
                NcStruct.Solids.SolidZylinder zyl = new NcStruct.Solids.SolidZylinder(cutt, "ZYLINDER", "&DSize", "&Radius", "32");
                zyl.Movements.Add(new NcMovementRotationGRAD("90", "0", "0"));
                zyl.BooleanOperation = eBooleanOperation.eDifference;
                cutt.Solids.Add(zyl);
                //------------------------------------------------------------
                root.Parameter.Add(new NcPara("RL", RL, null));
                root.Parameter.Add(new NcPara("R", dRadius, null));
                root.Parameter.Add(new NcPara("Abs", dBackCut, null));
                root.Parameter.Add(new NcPara("Tie", dDepth, null));
                //------------------------------------------------------------
                root.Typ = (int)Torvolio.CyNcStruct.NcNodeTypes.CNCMachineTyp.ePROFILE_CONVEX;
                root.RefPageTyp = refPage;

                // Radius on the cutter reads &R, the root's copy of dRadius.
                cutt.Parameter.Add(new NcPara("Radius", 0.0, "&R"));
                // Traced with the defaults: R = 0.1, Abs = 0.03 and Tie = 0.02 give a cutter shift
                // of (-0.13, 0, 0.12), applied before the RL mirror.
                cutt.Movements.Add(new NcMovementTranslation("-&R-&Abs", "0", "+&R+&Tie"));
                cutt.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
                //------------------------------------------------------------
                cutt.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.eDifference;
                //------------------------------------------------------------
                root.Clients.Add(cutt);
                return root;
            }
            catch (Exception exc)
            {
                Torvolio.PrilaZo.Logging.Log(this, exc);
                return null;
            }
        }
    }

    //==========================================================================
    public class ParaBaseProfile: Torvolio.CyNcStruct.CAM.CncBasePara
    {
        /// <summary>
        /// Shared by derived profiles; ParaConvexProfile passes it on both as the root RL parameter
        /// and as the cutter's mirror argument.
        /// </summary>
        public int RL;
        //-------------------------------------------------------------
        public double Length
        {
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
        /// <summary>
        /// The defaults 0.020, 0.030 and 0.100 reach ParaConvexProfile's root as Tie, Abs and R.
        /// </summary>
        public double dDepth = 0.020;
        public double dBackCut = 0.030;
        public double dRadius = 0.100;
        //--------------------------------------------------------------
    }
}
