namespace FenviVan.MelvaTix.GeoTools
{
    using System.Collections.Generic;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;

    /// <summary>
    /// A set of usefull functions to work with polygons.
    /// </summary>
    public class PolyTools
    {
        /// <summary>
        /// Helper class for doing necessary calculations.
        /// </summary>
        private class JunctionHelpClass
        {
            /// <summary>
            /// The vector being scaled by length.
            /// </summary>
            public Vector3 v3;

            /// <summary>
            /// Scale of the vector.
            /// </summary>
            public double len;

            /// <summary>
            /// Initializes a new instance of the <see cref="JunctionHelpClass"/> class.
            /// </summary>
            /// <param name="v">A 3D Vector.</param>
            public JunctionHelpClass(Vector3 v)
            {
                // The length is taken before normalising, so it keeps the original edge length.
                this.v3 = v;
                this.len = v.Length;
            }
        }

        /// <summary>
        /// Check if a point lies on the boundary of a polygon.
        /// </summary>
        /// <param name="ply">Polygon containing points.</param>
        /// <param name="point">2D Vector representing a point.</param>
        /// <returns><c>true</c> if the operation was successful; otherwise, <c>false</c>.</returns>
        public static bool Poly2IsPointOnBorder(Poly2 ply, Vector2 point)
        {
            // The polygon is always treated as closed: the last point is checked against the
            // first.
            for (int i = 0; i < ply.Points.Count; ++i)
            {
                if (i == ply.Points.Count - 1)
                {
                    if (point.OnLineSegment(ply.Points[i], ply.Points[0]))
                    {
                        return true;
                    }
                }
                else
                {
                    if (point.OnLineSegment(ply.Points[i], ply.Points[i + 1]))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Removes the unnecessary points.
        /// </summary>
        /// <param name="ply">Polygon to precess.</param>
        /// <param name="tolDoublePts">The tolerance for duplicate points.</param>
        /// <param name="tolInLine">The tolerance for parallel lines.</param>
        public static void RemoveUnnecessaryPoints(Poly3 ply, double tolDoublePts, double tolInLine)
        {
            var edgeDirections = new List<JunctionHelpClass>();
            var doublePts = new Vector3List();

            // arrayLength is the last index. Polygons with fewer than three points are left
            // unchanged.
            int arrayLength = ply.Points.Count - 1;
            if (arrayLength < 2)
            {
                return;
            }

            // Each edge runs from a point to the next one, wrapping to the first at the end. Edges
            // shorter than tolDoublePts mark their end point as a duplicate.
            for (int nextIndex, i = 0; i < ply.Points.Count; ++i)
            {
                nextIndex = i + 1;
                if (nextIndex > arrayLength)
                {
                    nextIndex = 0;
                }

                JunctionHelpClass it = new JunctionHelpClass(ply.Points[nextIndex] - ply.Points[i]);
                if (it.len < tolDoublePts)
                {
                    // A duplicate's direction is not stored. The directions are rebuilt after
                    // removal, so the indices match the points again.
                    doublePts.Add(ply[nextIndex]);
                }
                else
                {
                    it.v3.x = it.v3.x / it.len;
                    it.v3.y = it.v3.y / it.len;
                    it.v3.z = it.v3.z / it.len;
                    edgeDirections.Add(it);
                }
            }

            // Points are removed by value, after the scan, so the loop indices are not shifted
            // while scanning.
            if (doublePts.Count > 0)
            {
                foreach (Vector3 doublePt in doublePts)
                {
                    ply.Points.Remove(doublePt);
                }

                arrayLength = ply.Points.Count - 1;
                doublePts.Clear();
                edgeDirections.Clear();

                for (int nextIndex, i = 0; i < ply.Points.Count; ++i)
                {
                    nextIndex = i + 1;
                    if (nextIndex > arrayLength)
                    {
                        nextIndex = 0;
                    }

                    JunctionHelpClass it = new JunctionHelpClass(ply.Points[nextIndex] - ply.Points[i]);
                    it.v3.x = it.v3.x / it.len;
                    it.v3.y = it.v3.y / it.len;
                    it.v3.z = it.v3.z / it.len;
                    edgeDirections.Add(it);
                }
            }

            // A point is redundant when the edges entering and leaving it have near-equal unit
            // directions, meaning they continue straight on.
            for (int nextIndex, i = 0; i < ply.Points.Count; ++i)
            {
                nextIndex = i + 1;
                if (nextIndex > arrayLength)
                {
                    nextIndex = 0;
                }

                if (edgeDirections[i].v3.NearEqual(edgeDirections[nextIndex].v3, tolInLine))
                {
                    doublePts.Add(ply.Points[nextIndex]);
                }
            }

            // Removal again happens only after every point has been tested against the original
            // edge directions.
            foreach (Vector3 doublePt in doublePts)
            {
                ply.Points.Remove(doublePt);
            }
        }
    }
}
