/*
 * Builds the NC node for a marking made of one or two straight lines, and defines an event object
 * that pairs two elements with a placement kind. New_CNC stores RL, D and Wi on the root and puts
 * the line solids directly on root, with no cutter child. A second, offset line is added only when
 * the double-mark distance is above a small threshold. Failures are logged and give null.
 */
using Torvolio.CyCore;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.CyNcStruct.CAM;
using FenviVan.MelvaTix;

namespace FenviVan.MiviLio.NcStruct.CAM.Marking
{
    //==========================================================================
    public class ParaMarking : Torvolio.CyNcStruct.CAM.CncBasePara
    {
        public int RL;
        /// <summary>
        /// Distance between the two marks; values at or below 0.00001, zero and negatives included,
        /// give a single line.
        /// </summary>
        public double dDouMarkDis = 0.100;
        public double dAngle = 20;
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
                root.Name = "Marking";
                root.Parameter.Add(new NcPara("RL", RL, null));
                root.Parameter.Add(new NcPara("D", dDouMarkDis, null));
                root.Parameter.Add(new NcPara("Wi", dAngle, null));
                //------------------------------------------------------------
                root.Typ = (int)Torvolio.CyNcStruct.NcNodeTypes.CNCMachineTyp.eMARKING;
                root.RefPageTyp = refPage;

                // Line of length WY. Movements apply in order: turn 90 about X, turn Wi about Z,
                // shift back half of WY in Y, then mirror by RL.
                NcStruct.Solids.SolidLine line = new NcStruct.Solids.SolidLine(root, "LINE", "&WY");
                NcMovementRotationGRAD move_1 = new NcMovementRotationGRAD("90", "0", "0");
                NcMovementRotationGRAD move_2 = new NcMovementRotationGRAD("0", "0", "&Wi");
                NcMovementTranslation move_3 = new NcMovementTranslation("0", "-0.5*&WY", "0");
                NcMovementMirrow move_4 = new NcMovementMirrow("&RL", "0", "0");
                line.Movements.Add(move_1);
                line.Movements.Add(move_2);
                line.Movements.Add(move_3);
                line.Movements.Add(move_4);
                root.Solids.Add(line);
                //----------------------------------------------------------------
                if (dDouMarkDis > 0.00001)
                {
                    NcStruct.Solids.SolidLine cut = new NcStruct.Solids.SolidLine(root, "LINE", "&WY");
                    NcMovementRotationGRAD move_5 = new NcMovementRotationGRAD("90", "0", "0");
                    NcMovementRotationGRAD move_6 = new NcMovementRotationGRAD("0", "0", "&Wi");
                    // Shifts the second line in X by D divided by cos(Wi), so the offset grows
                    // with the angle; with D = 0.1 and cos(Wi) = 0.5 the shift is -0.2.
                    NcMovementTranslation move_7 = new NcMovementTranslation("-(&D/cos(&Wi))", "-0.5*&WY", "0");
                    NcMovementMirrow move_8 = new NcMovementMirrow("&RL", "0", "0");
                    cut.Movements.Add(move_5);
                    cut.Movements.Add(move_6);
                    cut.Movements.Add(move_7);
                    cut.Movements.Add(move_8);
                    // Union adds the second line to the first on the same root.
                    cut.BooleanOperation = eBooleanOperation.eUnion;
                    root.Solids.Add(cut);
                }

                return root;
            }
            catch (System.Exception ex) { Torvolio.PrilaZo.Logging.Log(this, ex); return null; }
        }
    }

    /// <summary>
    /// Carries two elements and the kind of placement between them, on top of the base event class.
    /// </summary>
    public class ParaMarkingEvent : MelvaTix.CncParaEvents
    {
        public eMarkingPlaceType placeType;

        public AECNcNodeElement element1;
        public AECNcNodeElement element2;

        /// <summary>
        /// Purlin-on-tie-piece shortcut: the purlin becomes element1, the tie piece becomes
        /// element2, and the kind is fixed.
        /// </summary>
        public ParaMarkingEvent(BeamPurlin purlin, BeamTiePiece tie) : base()
        {
            this.placeType = eMarkingPlaceType.ePurlinOnTiepiece;
            this.element1 = purlin;
            this.element2 = tie;
        }

        /// <summary>
        /// General form: the caller supplies both elements and the kind in whatever order it needs.
        /// </summary>
        public ParaMarkingEvent(AECNcNodeElement e1, AECNcNodeElement e2,eMarkingPlaceType t) : base()
        {
            this.element1 = e1;
            this.element2 = e2;
            this.placeType = t;
        }
    }
}
