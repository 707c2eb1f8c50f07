/*
 * Defines a simple scarf cut solid from five parameters: LX, WY, HZ, T1 and T2. A six-point
 * profile in the YZ plane is swept along x over the length LX and placed with the global matrix.
 * The constructor's order fixes the indices CreateSolid reads. CreateSolid returns false when any
 * parameter is near zero or when anything throws.
 */
using System;


using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.Solids
{
    [Serializable]
    public class SolidSimpleScarf : NcBaseSolid
    {
        public SolidSimpleScarf(NcBaseNode parent) : base(parent) { }

        public SolidSimpleScarf(NcBaseNode parent, string name, string lenX, string widthY,
                                string heightZ, string depth1, string depth2) : base(parent)
        {
            Name = name;

            // CreateSolid reads these by index 0 to 4.
            Parameter.SetCapacity(5);
            Parameter.Add(new NcPara("LX", 0.0, lenX));
            Parameter.Add(new NcPara("WY", 0.0, widthY));
            Parameter.Add(new NcPara("HZ", 0.0, heightZ));
            Parameter.Add(new NcPara("T1", 0.0, depth1));
            Parameter.Add(new NcPara("T2", 0.0, depth2));
        }

        protected SolidSimpleScarf(System.Runtime.Serialization.SerializationInfo info,
                                   System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }

        public override NcBaseObj Clone(object parentObj)
        {
            SolidSimpleScarf obj = new SolidSimpleScarf(parentObj as NcBaseNode);
            obj.Copy(this);
            return obj;
        }

        public override bool CreateSolid(Matrix34 globMatrix)
        {
            try
            {
                double lx = Parameter[0].mVal.dVal;
                double wy = Parameter[1].mVal.dVal;
                double hz = Parameter[2].mVal.dVal;
                double t1 = Parameter[3].mVal.dVal;
                double t2 = Parameter[4].mVal.dVal;

                if (Util.Abs(lx) < 1.0E-8) return false;
                if (Util.Abs(wy) < 1.0E-8) return false;
                if (Util.Abs(hz) < 1.0E-8) return false;
                // T1 and T2 must each be non-zero, though only their sum shapes the profile.
                if (Util.Abs(t1) < 1.0E-8) return false;
                if (Util.Abs(t2) < 1.0E-8) return false;

                // All radius and points wird in dieser Methode ertsw doppelt gerechnet, 
                // ich noehme hier noch lx halbieren noch einmal
                double c = 1.0;
                // Halving LX and sweeping 2*lx from x=-lx gives a solid exactly LX long, centred
                // on x=0; c is 1, so it scales nothing.
                lx = (lx / 2) * c;
                wy *= c;
                hz *= c;
                // extr, half of LX, extends the profile past the cut on the outer sides.
                double extr = lx;
                Poly3 poly = new Poly3();
                // For example, LX=0.2, WY=0.1, HZ=0.12, T1=0.02, T2=0.03 give lx=extr=0.1 and the
                // (y, z) points (-0.1,-0.1), (0.1,-0.1), (0.1,0), (0,0.07), (0,0.17), (-0.1,0.17).
                // The scarf face is the edge from (WY,0) to (0,HZ-T1-T2).
                poly.Points.Add(new Vector3(-lx, -extr, -extr));
                poly.Points.Add(new Vector3(-lx, (wy), -extr));
                poly.Points.Add(new Vector3(-lx, (wy), 0));
                poly.Points.Add(new Vector3(-lx, 0, hz - t1 - t2));
                poly.Points.Add(new Vector3(-lx, 0, hz - t1 - t2 + extr));
                poly.Points.Add(new Vector3(-lx, -extr, hz - t1 - t2 + extr));

                Vector3 dir = new Vector3(2 * lx, 0, 0);

                Torvolio.CySolid.Solid solid = new Torvolio.CySolid.Solid();
                solid.Sweep(poly, dir, MaterialID, MaterialID, MaterialID);
                solid.Transform(new Matrix4(globMatrix));
                mSolid = new SolidObj(globMatrix, this, solid);
                return true;
            }
            catch
            {
                return false;
            }
        }

    }
}
