/*
 * Builds the NC node for planing up to four faces of a piece. The root stores RL, the sides code
 * Sei, L, Di and a fixed T of 0.002. A child cutter holds one long brick per face chosen by the
 * digits of iSides, and each brick's size formula repeats the same choice. Each brick is shifted
 * in X by the planing length when one is given, mirrored when RL is 0, and unioned with the
 * others. The cutter is attached to root and root is returned, or null after a logged failure.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.Planing
{
    //==========================================================================
    public class ParaPlaning : Torvolio.CyNcStruct.CAM.CncBasePara
    {
        public int RL;
        /// <summary>
        /// Decimal digits select faces: 1 builds solid_1, 2 builds solid_4, 3 builds solid_2 and 4
        /// builds solid_3. A code that is in none of the skip lists, such as 0 or 1234, builds all
        /// four. The default 1 builds only solid_1.
        /// </summary>
        public int iSides = 1;
        public int iTimberSizing;
        /// <summary>
        /// Planing length L; a value of 0 removes the X shift from every brick.
        /// </summary>
        public double dPlaningLength = 0.500;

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

        public NcNode New_CNC()
        {
            try
            {
                NcNode root = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
                //------------------------------------------------------------
                root.Name = "Planing";
                root.Parameter.Add(new NcPara("RL", RL, null));
                root.Parameter.Add(new NcPara("Sei", iSides, null));
                root.Parameter.Add(new NcPara("L", dPlaningLength, null));
                root.Parameter.Add(new NcPara("Di", iTimberSizing, null));
                // T is always 0.002 here. Each brick's offset includes it with a sign that moves
                // the brick that far toward the middle of the HZ or WY range.
                root.Parameter.Add(new NcPara("T", 0.002, null));
                //------------------------------------------------------------
                root.Typ = (int)Torvolio.CyNcStruct.NcNodeTypes.CNCMachineTyp.ePLANING;
                root.RefPageTyp = refPage;

                //------------------------------------------------------------
                NcNode cutt = new NcNode(root);
                cutt.Name = "CNC_DIFF_1";
                //------------------------------------------------------------
                if (iSides != 02 && iSides != 03 && iSides != 04 && iSides != 23 && iSides != 24 && iSides != 34 && iSides != 234)
                {
                    // Length is 20 DSize. The third size repeats the C# test as a product of
                    // comparisons, so it drops to zero whenever Sei evaluates to one of the same
                    // seven codes.
                    SolidBrick solid_1 = new SolidBrick(cutt, "BRICK", "&DSIZE*20", "&DSIZE", "&DSize*(&Sei!=2)*(&Sei!=3)*(&Sei!=4)*(&Sei!=23)*(&Sei!=24)*(&Sei!=34)*(&Sei!=234)");
                    // Traced X shift: L = 0.5 and Di = 0 give -10*DSize + 0.5, while L = 0 or any
                    // nonzero Di gives 0. The Z offset HZ + 0.5*DSize - T is the highest of the
                    // four bricks.
                    NcMovementTranslation move_1 = new NcMovementTranslation("(-10*&DSize+&L)*(&L!=0)*(&Di==0)", "0", "&HZ+0.5*&DSize-&T");
                    // The mirror factor is (RL==0): 1 when RL is 0 and 0 for any other RL.
                    NcMovementMirrow move_2 = new NcMovementMirrow("(&RL==0)", "0", "0");
                    solid_1.Movements.Add(move_1);
                    solid_1.Movements.Add(move_2);
                    cutt.Solids.Add(solid_1);
                }
                //------------------------------------------------------------
                if (iSides != 01 && iSides != 02 && iSides != 04 && iSides != 12 && iSides != 14 && iSides != 24 && iSides != 124)
                {
                    SolidBrick solid_2 = new SolidBrick(cutt, "BRICK", "&DSIZE*20", "&DSIZE", "&DSize*(&Sei!=1)*(&Sei!=2)*(&Sei!=4)*(&Sei!=12)*(&Sei!=14)*(&Sei!=24)*(&Sei!=124)");
                    NcMovementTranslation move_1 = new NcMovementTranslation("(-10*&DSize+&L)*(&L!=0)*(&Di==0)", "0", "-0.5*&DSize+&T");
                    NcMovementMirrow move_2 = new NcMovementMirrow("(&RL==0)", "0", "0");
                    solid_2.Movements.Add(move_1);
                    solid_2.Movements.Add(move_2);
                    solid_2.BooleanOperation = eBooleanOperation.eUnion;
                    cutt.Solids.Add(solid_2);
                }
                //-----------------------------------------------------------------
                if (iSides != 01 && iSides != 02 && iSides != 03 && iSides != 13 && iSides != 12 && iSides != 23 && iSides != 123)
                {
                    SolidBrick solid_3 = new SolidBrick(cutt, "BRICK", "&DSIZE*20", "&DSIZE", "&DSize*(&Sei!=1)*(&Sei!=2)*(&Sei!=3)*(&Sei!=13)*(&Sei!=12)*(&Sei!=23)*(&Sei!=123)");
                    NcMovementTranslation move_1 = new NcMovementTranslation("(-10*&DSize+&L)*(&L!=0)*(&Di==0)", "-0.5*&WY-0.5*&DSize+&T", "0.5*&HZ");
                    NcMovementMirrow move_2 = new NcMovementMirrow("(&RL==0)", "0", "0");
                    solid_3.Movements.Add(move_1);
                    solid_3.Movements.Add(move_2);
                    solid_3.BooleanOperation = eBooleanOperation.eUnion;
                    cutt.Solids.Add(solid_3);
                }
                //-----------------------------------------------------------------
                if (iSides != 01 && iSides != 03 && iSides != 04 && iSides != 13 && iSides != 14 && iSides != 34 && iSides != 134)
                {
                    SolidBrick solid_4 = new SolidBrick(cutt, "BRICK", "&DSIZE*20", "&DSIZE", "&DSize*(&Sei!=1)*(&Sei!=3)*(&Sei!=4)*(&Sei!=13)*(&Sei!=14)*(&Sei!=34)*(&Sei!=134)");
                    NcMovementTranslation move_1 = new NcMovementTranslation("(-10*&DSize+&L)*(&L!=0)*(&Di==0)", "0.5*&WY+0.5*&DSize-&T", "0.5*&HZ");
                    NcMovementMirrow move_2 = new NcMovementMirrow("(&RL==0)", "0", "0");
                    solid_4.Movements.Add(move_1);
                    solid_4.Movements.Add(move_2);
                    solid_4.BooleanOperation = eBooleanOperation.eUnion;
                    cutt.Solids.Add(solid_4);
                }
                //-----------------------------------------------------------------
                cutt.Parameter.Add(new NcPara("RL", 0.0, "&RL"));
                cutt.Parameter.Add(new NcPara("Sei", 0.0, "&Sei"));
                cutt.Parameter.Add(new NcPara("L", 0.0, "&L"));
                cutt.Parameter.Add(new NcPara("T", 0.0, "&T"));
                cutt.Parameter.Add(new NcPara("Di", 0.0, "&Di"));
                cutt.Parameter.Add(new NcPara("HZ", 0.0, "&HZ"));
                cutt.Parameter.Add(new NcPara("WY", 0.0, "&WY"));
                // The cutter itself is marked union, not difference.
                cutt.BooleanOperation = Torvolio.CyNcStruct.eBooleanOperation.eUnion;
                //------------------------------------------------------------
                root.Clients.Add(cutt);
                //------------------------------------------------------------
                return root;
            }
            catch (System.Exception ex)
            {
                // Any exception is logged against this object, and the caller gets null instead of
                // a partly built node.
                Torvolio.PrilaZo.Logging.Log(this, ex);
                return null;
            }
        }
    }
}
