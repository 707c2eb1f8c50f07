// Stand-in for the DWG/DXF COM server: a POLYLINE read from a DXF file with its VERTEX records: the vertices as x,y,z
// triples, closed by flag bit 1 of group 70.
using System.Collections.Generic;
using TeighaX;

namespace TeighaXServer
{
    public class AcadPolylineEntity : AcadEntityBase, IAcadPolyline
    {
        internal readonly List<DxfData> vertices = new List<DxfData>();

        internal AcadPolylineEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return (data.Int(70, 0) & 8) != 0 ? "AcDb3dPolyline" : "AcDb2dPolyline"; } }

        public object Coordinates
        {
            get
            {
                double[] result = new double[3 * vertices.Count];
                for (int i = 0; i < vertices.Count; i++)
                {
                    double[] p = vertices[i].Point(10);
                    result[3 * i] = p[0];
                    result[3 * i + 1] = p[1];
                    result[3 * i + 2] = p[2];
                }
                return result;
            }
        }

        public bool Closed { get { return (data.Int(70, 0) & 1) != 0; } }
    }
}
