// Stand-in for the DWG/DXF COM server: the DXF object coordinate system of an extrusion direction
// (arbitrary axis algorithm), to turn OCS points into world points.
using System;

namespace TeighaXServer
{
    internal static class Ocs
    {
        internal static double[] ToWorld(double[] normal, double[] p)
        {
            double[] nz = Unit(normal);
            double[] ax = Math.Abs(nz[0]) < 1.0 / 64.0 && Math.Abs(nz[1]) < 1.0 / 64.0
                ? Unit(Cross(new double[] { 0.0, 1.0, 0.0 }, nz))
                : Unit(Cross(new double[] { 0.0, 0.0, 1.0 }, nz));
            double[] ay = Unit(Cross(nz, ax));
            return new double[]
            {
                p[0] * ax[0] + p[1] * ay[0] + p[2] * nz[0],
                p[0] * ax[1] + p[1] * ay[1] + p[2] * nz[1],
                p[0] * ax[2] + p[1] * ay[2] + p[2] * nz[2],
            };
        }

        internal static double[] Cross(double[] a, double[] b)
        {
            return new double[] { a[1] * b[2] - a[2] * b[1], a[2] * b[0] - a[0] * b[2], a[0] * b[1] - a[1] * b[0] };
        }

        internal static double[] Unit(double[] a)
        {
            double l = Math.Sqrt(a[0] * a[0] + a[1] * a[1] + a[2] * a[2]);
            return l > 0.0 ? new double[] { a[0] / l, a[1] / l, a[2] / l } : new double[] { 0.0, 0.0, 1.0 };
        }
    }
}
