/*
 * Builds the node for joint type 305 as a parent node holding the user's parameters and one child
 * node carrying the cutting solid. The child's parallelogram is placed from the child's own
 * parameters, which are expressions over the parent's values, and the edge number selects which
 * corner offset is applied. The child is rotated by the outer angle, shifted in y, marked plus and
 * added to the parent's clients. A thrown exception is logged and null is returned.
 */
using System;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints
{
    public class ParaPlumbHousing : ParaBaseHouseLapJoints
    {
        //NcTyp = 305
        public double dHeight = 0.04;
        public double dAngle = 30; //Outer angle (Wi); positive in edge = 1; negative in edge = 4
        public double dInnerAngle = 90; //90-Outer angle; positive in edge = 1; negative in edge = 4
        public int iForm = 0; //0 = Form = 0°, 1 = (->/) Form = 1
        public int iEdge = 1; //1 = angle on edge = 1, 2 = angle on opposite edge = 2, 3 = angle on left side = 3, 4 = angle on right side = 4

        public NcNode New_CNC()
        {
            try
            {
                NcNode m_CncStruct = CncBase.New_CNC();
                m_CncStruct.Name = "PlumbHousing"; // simplified name

                // The child is constructed with the parent node, and the solid is attached to the
                // child rather than to the parent.
                NcNode plumbDiff = new NcNode(m_CncStruct);
                plumbDiff.Name = "CNC_DIFF_1";

                SolidParallelo par = new SolidParallelo(plumbDiff, "PARA", "&DSize", "&B", "&H", "&IW");
                par.Movements.Add(new NcMovementRotationGRAD("0", "90", "90"));
                // The z term is -0.5*&DSize+&T when T is nonzero and 0 when T is zero, because
                // (&T!=0) switches off only the half-size part. With T = 0.04 the shift is 0.04 -
                // 0.5*&DSize.
                par.Movements.Add(new NcMovementTranslation("0.5*TAN(90-&IW)*&H", "0.5*&H", "-0.5*&DSize*(&T!=0)+&T"));
                // Each of these three shifts is multiplied by (&E==n), so only the one for the
                // chosen edge is nonzero, and for E = 1 all three vanish. When &IW is 90, 90-&IW
                // is 0, so the COS factor is 1 and each TAN term drops to 0. Edge 2 then shifts by
                // -B and edge 4 only by -H in y.
                par.Movements.Add(new NcMovementTranslation("(-&B/COS(90-&IW))*(&E==2)", "0", "0")); // edge 2
                par.Movements.Add(new NcMovementTranslation("(-&B/COS(90-&IW)-&H*TAN(90-&IW))*(&E==3)", "-&H*(&E==3)", "0")); // edge 3
                par.Movements.Add(new NcMovementTranslation("(-&H*TAN(90-&IW))*(&E==4)", "-&H*(&E==4)", "0")); // edge 4
                plumbDiff.Solids.Add(par);

                m_CncStruct.Parameter.Add(new NcPara("H", this.dHeight));
                m_CncStruct.Parameter.Add(new NcPara("B", this.dWidth));
                m_CncStruct.Parameter.Add(new NcPara("E", this.iEdge));
                m_CncStruct.Parameter.Add(new NcPara("W", this.dAngle));
                m_CncStruct.Parameter.Add(new NcPara("IW", this.dInnerAngle));
                m_CncStruct.Parameter.Add(new NcPara("T", this.dDepth));
                m_CncStruct.Parameter.Add(new NcPara("F", this.iForm));
                m_CncStruct.Parameter.Add(new NcPara("Arf", this.splinterFree));
                m_CncStruct.Typ = 305;
                m_CncStruct.RefPageTyp = this.refPage; //bottum referenced construction element

                // H and B fall back to &DSize when zero, T, E and IW are passed through unchanged,
                // and the outer angle W is used only by the child's own rotation below.
                plumbDiff.Parameter.Add(new NcPara("H", 0, "&DSize*(&H==0)+&H"));
                plumbDiff.Parameter.Add(new NcPara("B", 0, "&DSize*(&B==0)+&B"));
                plumbDiff.Parameter.Add(new NcPara("T", 0, "&T"));
                plumbDiff.Parameter.Add(new NcPara("E", 0, "&E"));
                plumbDiff.Parameter.Add(new NcPara("IW", 0, "&IW"));
                // The whole child is rotated by the negated outer angle, so the default dAngle of
                // 30 gives -30 about z.
                plumbDiff.Movements.Add(new NcMovementRotationGRAD("0", "0", "-&W"));
                plumbDiff.Movements.Add(new NcMovementTranslation("0", "-&WY*0.5", "0"));
                plumbDiff.BooleanOperation = eBooleanOperation.plus;

                m_CncStruct.Clients.Add(plumbDiff);

                return m_CncStruct;
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, ex);
                return null;
            }
        }
    }
}
