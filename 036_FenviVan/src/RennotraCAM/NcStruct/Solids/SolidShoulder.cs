/*
 * Defines a shoulder cut solid from seven named parameters. A side profile in the YZ plane is
 * built from height HZ, angle WI in degrees, depths T1 and T2 and joint offset FU, then swept
 * along x. The constructor fixes the parameter order that CreateSolid reads by index, while the
 * serialization constructor and Clone rebuild instances. CreateSolid returns false rather than
 * throwing for degenerate sizes, for a joint combined with a T1 depth, or on any exception. On
 * success the swept solid is moved by the global matrix and kept in mSolid.
 */
using System;
using System.Linq;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyCore.Tools;
using Torvolio.PrilaZo;

namespace FenviVan.MiviLio.NcStruct.Solids
{
    [Serializable]
    public class SolidShoulder : NcBaseSolid
    {
        public SolidShoulder(NcBaseNode parent) : base(parent) { }

        public SolidShoulder(NcBaseNode parent,string name,string lenX,string widthY,
                             string heightZ,string angle,string depth1,string depth2,string joint) : base(parent)
        {
            Name = name;

            // Order matters: CreateSolid reads these by index 0 to 6.
            Parameter.SetCapacity(7);
            Parameter.Add(new NcPara("LX",0.0,lenX));
            Parameter.Add(new NcPara("WY",0.0,widthY));
            Parameter.Add(new NcPara("HZ",0.0,heightZ));
            Parameter.Add(new NcPara("WI",0.0,angle));
            Parameter.Add(new NcPara("T1",0.0,depth1));
            Parameter.Add(new NcPara("T2",0.0,depth2));
            Parameter.Add(new NcPara("FU",0.0,joint));
        }

        protected SolidShoulder(System.Runtime.Serialization.SerializationInfo info,
                                   System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }

        public override NcBaseObj Clone(object parentObj)
        {
            SolidShoulder obj = new SolidShoulder(parentObj as NcBaseNode);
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
                double wi = Parameter[3].mVal.dVal;
                double t1 = Parameter[4].mVal.dVal;
                double t2 = Parameter[5].mVal.dVal;
                double shift = Parameter[6].mVal.dVal;

                if (Util.Abs(lx) < 1.0E-8) return false;
                // WY only has to be non-zero; the profile never uses it.
                if (Util.Abs(wy) < 1.0E-8) return false;
                if (Util.Abs(hz) < 1.0E-8) return false;
                // A joint offset and a T1 depth are not combined: both above 1E-5 returns false.
                if (shift > 1.0E-5 && t1 > 1.0E-5)
                    return false;

                // WI is in degrees. x2 = FU/cos(WI) raises the T2 corner, and dist1oben =
                // FU*sin(WI) pulls the top edge x0 back.
                double x2 = shift / Math.Cos(wi / 180.0 * Math.PI);
                double dist1oben = shift * Math.Sin(wi / 180.0 * Math.PI);

                // (x1, z1) is the T2 step corner: x1 = T2/sin(WI) and z1 = T2/cos(WI) + x2.
                double x1 = t2 / Math.Sin(wi / 180.0 * Math.PI);
                double z1 = t2 / Math.Sin((90.0 - wi) / 180.0 * Math.PI) + x2;
                // The sloped face meets height HZ here; HZ=0.1, WI=45, FU=0 gives x0=0.1.
                double x0 = hz / Math.Tan(wi / 180.0 * Math.PI) - dist1oben;

                // wi2 halves the supplementary angle, so 180-WI-wi2 equals wi2. The next lines
                // reduce to x22 = x0 + T1/tan(wi2) and alt2 = HZ - T1. For example, WI=45 and
                // T1=0.02 give wi2=67.5, x22 of about 0.1083 and alt2=0.08.
                double wi2 = (180.0 - wi) / 2.0;
                double x3 = t1 / Math.Sin(wi2 / 180.0 * Math.PI);// x-Wert für 2.zweiten Punkt String

                double x22 = x0 + (x3 * Math.Cos((180.0 - wi - wi2) / 180.0 * Math.PI));
                double alt2 = hz - (x3 * Math.Sin((180.0 - wi - wi2) / 180.0 * Math.PI));

                // bdir is the outer margin of the profile: at least LX and at least 0.05 beyond
                // x22.
                double bdir = lx;
                bdir = Math.Max(x22 + 0.05, bdir);

                // The profile sits in the plane x=-LX with y across and z up. It starts with three
                // margin corners, then the top edge at y=x0, then the optional step points back
                // toward y=0.
                Poly3 poly = new Poly3();
                poly.Points.Add(new Vector3(-lx, 0, 0));
                poly.Points.Add(new Vector3(-lx, 0, -bdir));
                poly.Points.Add(new Vector3(-lx, bdir, -bdir));
                poly.Points.Add(new Vector3(-lx, bdir, bdir * 2));
                poly.Points.Add(new Vector3(-lx, x0, bdir * 2));
                poly.Points.Add(new Vector3(-lx, x0, hz));
                // The T1 point is skipped when it coincides with the top corner, as it does for T1
                // = 0.
                if (Math.Abs(x0 - x22) > 1.0E-5 || Math.Abs(hz - alt2) > 1.0E-5)
                {
                    poly.Points.Add(new Vector3(-lx, x22, alt2));
                }
                // The T2 corner is added when either coordinate is positive; the foot at z=0 is
                // added only when x1 is positive.
                if ((x1 > 1.0E-5) || (z1 > 1.0E-5))
                {
                    poly.Points.Add(new Vector3(-lx, x1, z1));
                }
                if (x1 > 1.0E-5)
                {
                    poly.Points.Add(new Vector3(-lx, x1, 0));
                }
                // Seven points means exactly one optional point was added: the T1 point alone, or
                // the T2 corner alone with x1 not positive. The vertical edges 4-5 and 1-0 are
                // then shifted 0.02 toward negative y and re-intersected with their neighbouring
                // edges. Their two points are replaced only when that intersection lies more than
                // 0.01 inside the old corner height.
                if (poly.Points.Count == 7)
                {
                    RayXYZ Strahl11 = new RayXYZ(true, poly.Points[4], poly.Points[5]);
                    RayXYZ Strahl12 = new RayXYZ(true, poly.Points[6], poly.Points[5]);
                    RayXYZ Strahl21 = new RayXYZ(true, poly.Points[6], poly.Points[0]);
                    RayXYZ Strahl22 = new RayXYZ(true, poly.Points[1], poly.Points[0]);
                    double OffsetLaenge = 0.02;
                    Strahl11.Org.y -= OffsetLaenge;
                    Strahl22.Org.y -= OffsetLaenge;
                    Vector3 checkpoint = RayXYZ.InterSectionTwoRays(Strahl11, Strahl12);
                    if (checkpoint != null && checkpoint.z < (poly.Points[4].z - 0.01))
                    {
                        poly.Points[4].CopyValuesFrom(Strahl11.Org);
                        poly.Points[5].CopyValuesFrom(checkpoint);
                    }
                    checkpoint = RayXYZ.InterSectionTwoRays(Strahl22, Strahl21);
                    if (checkpoint != null && checkpoint.z > (poly.Points[1].z + 0.01))
                    {
                        poly.Points[1].CopyValuesFrom(Strahl22.Org);
                        poly.Points[0].CopyValuesFrom(checkpoint);
                    }
                }
                // Sweeping 2*LX from x=-LX makes the solid 2*LX long, centred on x=0.
                Vector3 dir = new Vector3(2 * lx, 0, 0);

                Torvolio.CySolid.Solid solid = new Torvolio.CySolid.Solid();
                solid.Sweep(poly, dir, MaterialID, MaterialID, MaterialID);
                // Global coordinates are applied before the result is stored in mSolid.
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
