// Stand-in for the DWG/DXF COM server: an ARC read from a DXF file: centre, radius and start/end angles (degrees) in its object
// coordinate system.
using System;
using TeighaX;

namespace TeighaXServer
{
    public class AcadArcEntity : AcadEntityBase, IAcadArc
    {
        internal AcadArcEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbArc"; } }

        public object Center { get { return World(10); } }

        public double Radius { get { return data.Double(40, 0.0); } }

        public object Normal { get { return data.Normal; } }

        public object StartPoint { get { return PointAt(data.Double(50, 0.0)); } }

        public object EndPoint { get { return PointAt(data.Double(51, 0.0)); } }

        private double[] PointAt(double degrees)
        {
            double a = degrees * Math.PI / 180.0;
            double[] c = data.Point(10);
            double r = Radius;
            return Ocs.ToWorld(data.Normal, new double[] { c[0] + r * Math.Cos(a), c[1] + r * Math.Sin(a), c[2] });
        }
    }
}
