using System;
using System.Collections.Generic;

namespace A {
    /// <summary>
    /// Building of a raster (<see cref="IR"/>): x and y lines through given coordinates, sorted and
    /// refined. The code calls these methods under the names (F, U) that IR uses for its line
    /// arrays; C# keeps a field and a method of one name apart only across a base class.
    /// </summary>
    internal abstract class IRBase {
        /// <summary>
        /// Holds the x lines.
        /// </summary>
        protected List<SR> xLines = new List<SR>();

        /// <summary>
        /// Holds the y lines.
        /// </summary>
        protected List<SR> yLines = new List<SR>();

        /// <summary>
        /// Holds two coordinates closer than this as one line.
        /// </summary>
        private const double Tolerance = 1e-8;

        /// <summary>
        /// Returns the x line at the coordinate, adding it if there is none.
        /// </summary>
        public SR F(double x) {
            return GetLine(xLines, x);
        }

        /// <summary>
        /// Returns the y line at the coordinate, adding it if there is none.
        /// </summary>
        public SR U(double y) {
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

        private static SR GetLine(List<SR> lines, double value) {
            foreach (SR line in lines) {
                if (Math.Abs(line.Value - value) < Tolerance) {
                    return line;
                }
            }

            SR added = new SR(value);
            lines.Add(added);
            return added;
        }

        private static void Refine(List<SR> lines, double size) {
            if (size <= 0) {
                return;
            }

            for (int i = lines.Count - 1; i > 0; i--) {
                double start = lines[i - 1].Value;
                double gap = lines[i].Value - start;
                int count = (int)Math.Ceiling(gap / size - 1e-9);
                for (int j = count - 1; j > 0; j--) {
                    lines.Insert(i, new SR(start + gap * j / count));
                }
            }
        }
    }
}
