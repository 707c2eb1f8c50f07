/*
 * Defines a prism that approximates a cylinder along local z, with LX as its length and R as its
 * radius. It has N sides, but never fewer than 3. CreateSolid builds the regular polygon at
 * z=-LX/2, sweeps it by LX and applies the global matrix. It returns false for a near-zero length
 * or radius, or on any exception.
 */
using System;
using System.Linq;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.Solids
{
    [Serializable]
    public class SolidZylinder : NcBaseSolid
    {
        public SolidZylinder(NcBaseNode parent) : base(parent) { }

        public SolidZylinder(NcBaseNode parent,string name,string lenX,string radius,
                             string cntSegs) : base(parent)
        {
            Name = name;

            // CreateSolid reads these back by index 0 to 2.
            Parameter.SetCapacity(3);
            Parameter.Add(new NcPara("LX",0.0,lenX));
            Parameter.Add(new NcPara("R",0.0,radius));
            Parameter.Add(new NcPara("N",0.0,cntSegs));
        }

        protected SolidZylinder(System.Runtime.Serialization.SerializationInfo info,
                                   System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }

        public override NcBaseObj Clone(object parentObj)
        {
            SolidZylinder obj = new SolidZylinder(parentObj as NcBaseNode);
            obj.Copy(this);
            return obj;
        }

        public override bool CreateSolid(Matrix34 globMatrix)
        {
            try
            {
                // The length is halved so the solid is centred on z=0.
                double hz = Parameter[0].mVal.dVal / 2;
                double r = Parameter[1].mVal.dVal;
                int cntSegs = (int)Parameter[2].mVal.dVal;

                if (Util.Abs(hz) < 1.0E-8) return false;
                if (Util.Abs(r) < 1.0E-8) return false;

                Poly3 poly = new Poly3();
                // Fewer than three segments, including 0 or negative N, are raised to 3. N=8 gives
                // corners 45 degrees apart, starting on +x.
                int n = Util.Max(3, cntSegs);
                double dAngle = Math.PI * 2.0 / (double)n;
                double phi = 0;

                for (int i = 0; i < n; i++)
                {
                    poly.Points.Add(new Vector3(r * Math.Cos(phi), r * Math.Sin(phi), -hz));
                    phi += dAngle;
                }

                Vector3 dir = new Vector3(0, 0, 2 * hz);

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
