// Stand-in for the DWG/DXF COM server: a SPLINE read from a DXF file: its control points (10/20/30) as x,y,z triples, closed
// by flag bit 1 of group 70.
using System.Collections.Generic;
using TeighaX;

namespace TeighaXServer
{
    public class AcadSplineEntity : AcadEntityBase, IAcadSpline
    {
        internal AcadSplineEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbSpline"; } }

        public object ControlPoints
        {
            get
            {
                List<double> xs = data.Doubles(10);
                List<double> ys = data.Doubles(20);
                List<double> zs = data.Doubles(30);
                double[] result = new double[3 * xs.Count];
                for (int i = 0; i < xs.Count; i++)
                {
                    result[3 * i] = xs[i];
                    result[3 * i + 1] = i < ys.Count ? ys[i] : 0.0;
                    result[3 * i + 2] = i < zs.Count ? zs[i] : 0.0;
                }
                return result;
            }
        }

        public bool Closed { get { return (data.Int(70, 0) & 1) != 0; } }
    }
}
