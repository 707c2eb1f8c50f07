/*
 * Defines a tenon-shaped solid centred on the origin: an LX by WY footprint, HZ tall along z, with
 * either square corners or round ends approximated by N segments. CreateSolid halves all three
 * sizes, builds the footprint as a polygon at z=-HZ/2, sweeps it up by HZ, and applies the global
 * matrix. Near-zero sizes or any exception make it return false.
 */
using System;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.Solids
{
    [Serializable]
    public class SolidTenon : NcBaseSolid
    {
        public SolidTenon(NcBaseNode parent) : base(parent) { }

        public SolidTenon(NcBaseNode parent,string name,string lenX,string widthY,
                          string heightZ,string cntSegs) : base(parent)
        {
            Name = name;

            // CreateSolid reads these by index 0 to 3.
            Parameter.SetCapacity(4);
            Parameter.Add(new NcPara("LX",0.0,lenX));
            Parameter.Add(new NcPara("WY",0.0,widthY));
            Parameter.Add(new NcPara("HZ",0.0,heightZ));
            Parameter.Add(new NcPara("N", 0.0, cntSegs));
        }

        protected SolidTenon(System.Runtime.Serialization.SerializationInfo info,
                                   System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }

        public override NcBaseObj Clone(object parentObj)
        {
            SolidTenon obj = new SolidTenon(parentObj as NcBaseNode);
            obj.Copy(this);
            return obj;
        }

        public override bool CreateSolid(Matrix34 globMatrix)
        {
            try
            {
                // These are half sizes: the footprint runs from -lx to lx and from -wy to wy.
                double lx = Parameter[0].mVal.dVal / 2;
                double wy = Parameter[1].mVal.dVal / 2;
                double hz = Parameter[2].mVal.dVal / 2;
                // N is truncated toward zero, so 2.9 gives 2.
                int cntSegs = (int)Parameter[3].mVal.dVal;

                if (Util.Abs(lx) < 1.0E-8) return false;
                if (Util.Abs(wy) < 1.0E-8) return false;
                // A zero height, which the brace shoulder's tenon gets unless its conditions hold,
                // ends here with false.
                if (Util.Abs(hz) < 1.0E-8) return false;

                // All radius and points wird in dieser Methode ertsw doppelt gerechnet, 
                // ich noehme hier noch lx halbieren noch einmal

                Poly3 poly = new Poly3();
                // N of 0 or less gives a plain rectangle, listed counter-clockwise.
                if (cntSegs <= 0)
                {
                    poly.Points.Add(new Vector3(-lx, -wy, -hz));
                    poly.Points.Add(new Vector3(lx, -wy, -hz));
                    poly.Points.Add(new Vector3(lx, wy, -hz));
                    poly.Points.Add(new Vector3(-lx, wy, -hz));
                }
                else if (Util.Abs(lx-wy)<1.0E-8)
                {
                    // Equal halves give a regular polygon with 2N corners on radius lx, starting
                    // on +x; N=6 gives 12 points 30 degrees apart.
                    long n = 2 * cntSegs;
                    double dAngle = Math.PI / (double)cntSegs;
                    double r = lx;
                    double phi = 0;

                    for (int i = 0; i < n; i++)
                    {
                        poly.Points.Add(new Vector3(r * Math.Cos(phi), r * Math.Sin(phi), -hz));
                        phi += dAngle;
                    }
                } 
                else if (lx > wy)
                {
                    // Long along x: two half circles of radius wy centred at (br, 0) and (-br, 0),
                    // joined by straight sides. Each end has two tangent points and N-1 inner
                    // points 180/N degrees apart, 2N+2 points in all. For example, LX=0.1,
                    // WY=0.04, N=6 give r=0.02, br=0.03 and inner points from -60 to 60 degrees
                    // around (0.03, 0).
                    double dAngle = Math.PI / (double)cntSegs;
                    double r = wy;
                    double phi = -Math.PI / 2.0 + dAngle;
                    double br = lx - r;
                    poly.Points.Add(new Vector3(br, -wy, -hz));
                    for (int i = 1; i < cntSegs; i++)
                    {
                        poly.Points.Add(new Vector3(br + r * Math.Cos(phi),
                                                      r * Math.Sin(phi), -hz));
                        phi += dAngle;
                    }
                    poly.Points.Add(new Vector3(br, wy, -hz));
                    poly.Points.Add(new Vector3(-br, wy, -hz));
                    // The second end starts 180/N degrees past straight up, around (-br, 0).
                    phi = Math.PI / 2.0 + dAngle;
                    for (int i = 1; i < cntSegs; i++)
                    {
                        poly.Points.Add(new Vector3(-br + r * Math.Cos(phi),
                                                       r * Math.Sin(phi), -hz));
                        phi += dAngle;
                    }
                    poly.Points.Add(new Vector3(-br, -wy, -hz));
                }
                else
                {
                    // WY at least LX: the same shape turned a quarter, with ends of radius lx
                    // centred at (0, br) and (0, -br).
                    double dAngle = Math.PI / (double)cntSegs;
                    double r = lx;
                    double phi = dAngle;
                    double br = wy - r;
                    poly.Points.Add(new Vector3(lx, br, -hz));
                    for (int i = 1; i < cntSegs; i++)
                    {
                        poly.Points.Add(new Vector3(r * Math.Cos(phi),
                                                 br + r * Math.Sin(phi), -hz));
                        phi += dAngle;
                    }

                    poly.Points.Add(new Vector3(-lx, br, -hz));
                    poly.Points.Add(new Vector3(-lx, -br, -hz));
                    phi = Math.PI + dAngle;
                    for (int i = 1; i < cntSegs; i++)
                    {
                        poly.Points.Add(new Vector3(r * Math.Cos(phi),
                                                 -br + r * Math.Sin(phi), -hz));
                        phi += dAngle; 
                    }
                    poly.Points.Add(new Vector3(lx, -br, -hz));
                }
                
                // A sweep of 2*hz equals HZ, so z runs from -HZ/2 to HZ/2.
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
