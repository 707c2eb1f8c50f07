using System;
using System.Collections.Generic;

namespace A {
    /// <summary>
    /// Building of a raster (<see cref="Raster"/>): x and y lines through given coordinates, sorted and
    /// refined. The code calls these methods under the names (F, U) that Raster uses for its line
    /// arrays; C# keeps a field and a method of one name apart only across a base class.
    /// </summary>
    internal abstract class RasterBase {
        /// <summary>
        /// Holds the x lines.
        /// </summary>
        protected List<RasterLine> xLines = new List<RasterLine>();

        /// <summary>
        /// Holds the y lines.
        /// </summary>
        protected List<RasterLine> yLines = new List<RasterLine>();

        /// <summary>
        /// Holds two coordinates closer than this as one line.
        /// </summary>
        private const double Tolerance = 1e-8;

        /// <summary>
        /// Returns the x line at the coordinate, adding it if there is none.
        /// </summary>
        public RasterLine F(double x) {
            return GetLine(xLines, x);
        }

        /// <summary>
        /// Returns the y line at the coordinate, adding it if there is none.
        /// </summary>
        public RasterLine U(double y) {
            return GetLine(yLines, y);
        }

        /// <summary>
        /// Sorts the lines by coordinate.
        /// </summary>
        public void U() {
            xLines.Sort((a, b) => a.Value.CompareTo(b.Value));
            yLines.Sort((a, b) => a.Value.CompareTo(b.Value));
        }

        /// <summary>
        /// Adds evenly spaced lines wherever two sorted lines are farther apart than the size.
        /// </summary>
        public void P(double sizeX, double sizeY) {
            Refine(xLines, sizeX);
            Refine(yLines, sizeY);
        }

        private static RasterLine GetLine(List<RasterLine> lines, double value) {
            foreach (RasterLine line in lines) {
                if (Math.Abs(line.Value - value) < Tolerance) {
                    return line;
                }
            }

            RasterLine added = new RasterLine(value);
            lines.Add(added);
            return added;
        }

        private static void Refine(List<RasterLine> lines, double size) {
            if (size <= 0) {
                return;
            }

            for (int i = lines.Count - 1; i > 0; i--) {
                double start = lines[i - 1].Value;
                double gap = lines[i].Value - start;
                int count = (int)Math.Ceiling(gap / size - 1e-9);
                for (int j = count - 1; j > 0; j--) {
                    lines.Insert(i, new RasterLine(start + gap * j / count));
                }
            }
        }
    }
}
