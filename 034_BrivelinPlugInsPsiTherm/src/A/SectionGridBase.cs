using System.Collections.Generic;
using Torvolio.CyMath;

namespace A {
    /// <summary>
    /// Grid planes of a section (<see cref="SectionGrid"/>). The code calls the method under the name (F)
    /// that SectionGrid uses for a field; C# keeps a field and a method of one name apart only across a
    /// base class.
    /// </summary>
    internal abstract class SectionGridBase {
        /// <summary>
        /// Holds the planes across the x axis (normal x, D the x coordinate), sorted.
        /// </summary>
        protected List<Plane> xPlanes = new List<Plane>();

        /// <summary>
        /// Holds the planes across the y axis (normal y, D the y coordinate), sorted.
        /// </summary>
        protected List<Plane> yPlanes = new List<Plane>();

        /// <summary>
        /// Returns the planes of an axis ('X' or 'Y') from one coordinate to another.
        /// </summary>
        public Plane[] F(char axis, double from, double to) {
            List<Plane> planes = axis == 'X' ? xPlanes : yPlanes;
            List<Plane> found = new List<Plane>();
            foreach (Plane plane in planes) {
                if (plane.D > from - LR.ir && plane.D < to + LR.ir) {
                    found.Add(plane);
                }
            }

            return found.ToArray();
        }
    }
}
