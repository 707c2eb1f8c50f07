// Stand-in for the DWG/DXF COM server: an ELLIPSE read from a DXF file: world centre (10), major axis end relative to it
// (11), minor/major ratio (40), start and end parameters (41, 42).
using System;
using TeighaX;

namespace TeighaXServer
{
    public class AcadEllipseEntity : AcadEntityBase, IAcadEllipse
    {
        internal AcadEllipseEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbEllipse"; } }

        public object Center { get { return data.Point(10); } }

        public object Normal { get { return data.Normal; } }

        public double MajorRadius
        {
            get
            {
                double[] m = data.Point(11);
                return Math.Sqrt(m[0] * m[0] + m[1] * m[1] + m[2] * m[2]);
            }
        }

        public double MinorRadius { get { return MajorRadius * data.Double(40, 1.0); } }

        /// <summary>
        /// The angle from the major axis to the start point (not the parameter).
        /// </summary>
        public double StartAngle { get { return AngleOf(data.Double(41, 0.0)); } }

        public double EndAngle { get { return AngleOf(data.Double(42, 2 * Math.PI)); } }

        public object StartPoint { get { return PointAt(data.Double(41, 0.0)); } }

        public object EndPoint { get { return PointAt(data.Double(42, 2 * Math.PI)); } }

        private double AngleOf(double parameter)
        {
            double a = Math.Atan2(data.Double(40, 1.0) * Math.Sin(parameter), Math.Cos(parameter));
            return a < 0 ? a + 2 * Math.PI : a;
        }

        private double[] PointAt(double parameter)
        {
            double[] c = data.Point(10);
            double[] major = data.Point(11);
            double[] minor = Ocs.Cross(Ocs.Unit(data.Normal), major);
            double ratio = data.Double(40, 1.0);
            double cs = Math.Cos(parameter), sn = Math.Sin(parameter) * ratio;
            return new double[]
            {
                c[0] + major[0] * cs + minor[0] * sn,
                c[1] + major[1] * cs + minor[1] * sn,
                c[2] + major[2] * cs + minor[2] * sn,
            };
        }
    }
}
