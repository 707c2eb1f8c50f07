/*
 * Builds the NC node tree for a brace shoulder. A root node from CncBase holds the parameter
 * catalogue. One subtracting child node carries a SolidShoulder and, when iMorTen is 1, a
 * SolidTenon. The child's solids are sized and placed by expression strings that name parameters
 * with &, and the child declares each name it uses as an expression of the same &-name. Any
 * exception is logged and null is returned, so callers must handle null.
 */
using System;

using FenviVan.MiviLio.NcStruct.Solids;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyCore;
using Torvolio.PrilaZo;


namespace FenviVan.MiviLio.NcStruct.CAM.Shoulders
{
    public class ParaBraceShoulder : ParaBaseShoulder
    {
        /// <summary>
        /// Passed on as Fu. SolidShoulder.CreateSolid returns false when its joint value and its T1
        /// are both above 1E-5, so with this default any T1 above 1E-5 yields no shoulder solid.
        /// </summary>
        public double dJoint = 0.003;
        public NcNode New_CNC()
        {
            try
            { 
                NcNode cnc = CncBase.New_CNC();
                cnc.Name = "BraceShoulder";

                NcNode cncDiff = new NcNode(cnc);
                cncDiff.Name = "CNC_DIFF_1";

                // DSize is used for both length and width. The argument order must match the
                // indices CreateSolid reads: LX, WY, HZ, WI, T1, T2, FU.
                SolidShoulder gotShoulder = new SolidShoulder(cncDiff,"SHOULDER","&DSize","&DSize","&HZ",
                                                               "&Wi","&T1","&T2","&Fu");

                // Movements are added in this order. The translation is -HZ/tan(Wi), so HZ=0.1 at
                // Wi=45 gives -0.1 along x, and the mirror is driven by RL.
                gotShoulder.Movements.Add(new NcMovementRotationGRAD("0", "0", "90"));
                gotShoulder.Movements.Add(new NcMovementTranslation("-(&HZ/(tan(&Wi)))", "0", "0"));
                gotShoulder.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
                cncDiff.Solids.Add(gotShoulder);

                // 2-Tenon
                if (iMorTen == 1)
                {
                    // Length is the sloped face HZ/sin(Wi) shortened by T1/tan((180-Wi)/2). Height
                    // is DSize only when Zap is 1 and Fu and T2 are both 0, otherwise 0, and
                    // SolidTenon.CreateSolid then returns false for the zero height. N=6 rounds
                    // the ends with six segments.
                    SolidTenon moTen = new SolidTenon(cncDiff, "TENON",
                                                       "(&HZ/sin(&Wi))-(&T1/(tan((180-&Wi)/2)))",
                                                       "0.04", "&DSize*(&Zap==1)*(&Fu==0)*(&T2==0)", "6");

                    moTen.Movements.Add(new NcMovementTranslation("0", "0", "(0.5*&DSize-0.04)"));
                    moTen.Movements.Add(new NcMovementRotationGRAD("0", "-90", "0"));
                    moTen.Movements.Add(
                        new NcMovementTranslation("0", "0", "(((&HZ/sin(&Wi))-(&T1/(tan((180-&Wi)/2)))))*0.5"));
                    moTen.Movements.Add(new NcMovementRotationGRAD("0", "(180-90-&Wi)+atan(&T1/((&HZ/sin(&Wi))-(&T1/(tan((180-&Wi)/2)))))", "0"));
                    moTen.Movements.Add(new NcMovementTranslation("(&HZ/tan(&Wi))", "0", "0"));
                    // This mirror condition is the negation of the RL expression used on the
                    // shoulder.
                    moTen.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));
                    moTen.BooleanOperation = eBooleanOperation.SUB;
                    cncDiff.Solids.Add(moTen);
                }

                // Der Parameter-KATALOG
                cnc.Parameter.Add(new NcPara("RL", RL));
                cnc.Parameter.Add(new NcPara("Wi", dAngle));
                cnc.Parameter.Add(new NcPara("T1", dDepth1));
                cnc.Parameter.Add(new NcPara("T2", dDepth2));
                cnc.Parameter.Add(new NcPara("Zap", iMorTen));
                cnc.Parameter.Add(new NcPara("Fu", dJoint));
                cnc.Parameter.Add(new NcPara("Arf", splinterFree));


                cnc.Typ = 1001;
                cnc.RefPageTyp = refPage;

                // Each child parameter is the expression of the same &-name, which is how the
                // shoulder's and tenon's &-expressions get their values.
                cncDiff.Parameter.Add(new NcPara("HZ",0.0,"&HZ"));
                cncDiff.Parameter.Add(new NcPara("RL",0.0,"&RL"));
                cncDiff.Parameter.Add(new NcPara("Wi",0.0,"&Wi"));
                cncDiff.Parameter.Add(new NcPara("T1",0.0,"&T1"));
                cncDiff.Parameter.Add(new NcPara("T2",0.0,"&T2"));
                cncDiff.Parameter.Add(new NcPara("Zap",0.0,"&Zap"));
                cncDiff.Parameter.Add(new NcPara("Fu",0.0,"&Fu"));

                // The whole child, shoulder and tenon together, is subtracted.
                cncDiff.BooleanOperation = eBooleanOperation.SUB;

                cnc.Clients.Add(cncDiff);
        
                return cnc;
            }
            catch (Exception e)
            {
                Torvolio.PrilaZo.Logging.Log(this, e);
                return null;
            }
        }

    }
}
