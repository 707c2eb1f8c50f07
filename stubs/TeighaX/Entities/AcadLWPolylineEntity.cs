// Stand-in for the DWG/DXF COM server: an LWPOLYLINE read from a DXF file: its vertices (10/20) as x,y pairs in its object
// coordinate system, closed by flag bit 1 of group 70.
using System.Collections.Generic;
using TeighaX;

namespace TeighaXServer
{
    public class AcadLWPolylineEntity : AcadEntityBase, IAcadLWPolyline
    {
        internal AcadLWPolylineEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbPolyline"; } }

        public object Coordinates
        {
            get
            {
                List<double> xs = data.Doubles(10);
                List<double> ys = data.Doubles(20);
                double[] result = new double[2 * xs.Count];
                for (int i = 0; i < xs.Count; i++)
                {
                    result[2 * i] = xs[i];
                    result[2 * i + 1] = i < ys.Count ? ys[i] : 0.0;
                }
                return result;
            }
        }

        public bool Closed { get { return (data.Int(70, 0) & 1) != 0; } }
    }
}
