/*
 * Builds the NC node for a slot. The root gets RL, L, T, B and Arf from the fields. A single brick
 * of L by B by DSIZE is placed directly on root, shifted back by half of L and half of WY, raised
 * according to T, then mirrored by RL.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.Slot
{
    public class ParaSlot : Torvolio.CyNcStruct.CAM.CncBasePara
    {
        public int RL;
        public int splinterFree;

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
        /// Slot length, passed on as L; it also sizes the brick and sets its X shift.
        /// </summary>
        public double dMrtseLngth = 0.100;
        public double dDepth = 40;
        public double dWidth = 20;
        #region New CNC
        public NcNode New_CNC()
        {
            try
            {
                // A failure anywhere in this method is logged and returns null.
                NcNode root = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
                //------------------------------------------------------------
                root.Name = "Slot";
                root.Parameter.Add(new NcPara("RL", RL, null));
                root.Parameter.Add(new NcPara("L", dMrtseLngth, null));
                root.Parameter.Add(new NcPara("T", dDepth, null));
                root.Parameter.Add(new NcPara("B", dWidth, null));
                root.Parameter.Add(new NcPara("Arf", splinterFree, null));
                //------------------------------------------------------------
                root.Typ = (int)Torvolio.CyNcStruct.NcNodeTypes.CNCMachineTyp.eSLOT;
                root.RefPageTyp = refPage;
                //------------------------------------------------------------
                SolidBrick solid = new SolidBrick(root, "BRICK", "&L", "&B", "&DSIZE");
                //------------------------------------------------------------
                solid.Movements.Add(new NcMovementTranslation("-0.5*&L", "-0.5*&WY", "(&T!=0)*-0.5*&DSize+&T"));
                // The mirror comes after the translation, so it acts on the brick once it is
                // already in place.
                solid.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
                root.Solids.Add(solid);
                //------------------------------------------------------------
                return root;
            }
            catch (System.Exception ex) { Torvolio.PrilaZo.Logging.Log(this, ex); return null; }
        }
        #endregion
    }
}
