using System.Collections.Generic;
using Torvolio.CyMath;

namespace A {
    /// <summary>
    /// Section grid of the detail (columns and rows of planes) that regions align their mesh with.
    /// </summary>
    internal class SectionGrid : SectionGridBase {
        /// <summary>
        /// Holds the smallest x coordinate.
        /// </summary>
        public new double F;

        /// <summary>
        /// Holds the largest x coordinate.
        /// </summary>
        public double U;

        /// <summary>
        /// Holds the smallest y coordinate.
        /// </summary>
        public double P;

        /// <summary>
        /// Holds the largest y coordinate.
        /// </summary>
        public double V;

        /// <summary>
        /// Holds the index of the first column.
        /// </summary>
        public int jw;

        /// <summary>
        /// Holds the index of the first row.
        /// </summary>
        public int jx;

        /// <summary>
        /// Constructor from the x and y coordinates of the grid lines.
        /// </summary>
        public SectionGrid(IEnumerable<double> xLines, IEnumerable<double> yLines) {
            foreach (double x in xLines) {
                xPlanes.Add(new Plane(new Vector3(1, 0, 0), x));
            }

            foreach (double y in yLines) {
                yPlanes.Add(new Plane(new Vector3(0, 1, 0), y));
            }

            xPlanes.Sort((a, b) => a.D.CompareTo(b.D));
            yPlanes.Sort((a, b) => a.D.CompareTo(b.D));
            if (xPlanes.Count > 0) {
                F = xPlanes[0].D;
                U = xPlanes[xPlanes.Count - 1].D;
            }

            if (yPlanes.Count > 0) {
                P = yPlanes[0].D;
                V = yPlanes[yPlanes.Count - 1].D;
            }
        }
    }
}
