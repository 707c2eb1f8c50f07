/*
 * Holds two small immutable records, one naming a point of a 2D line by index with a move-outer
 * flag, and one pairing a 3D translation with a removed flag.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Visitor
{
    class MovedLinePoint
    {
        public Line2 Line { get; }
        internal bool MoveOuter { get; }
        internal int PointIndex { get; }

        internal MovedLinePoint(bool moveOuter, Line2 line, int pointIndex)
        {
            this.Line = line;
            this.MoveOuter = moveOuter;
            this.PointIndex = pointIndex;
          }
    }

    class MoveResult
    {
        public Vector3 Translation { get; }
        public bool Removed { get; }
        /// <summary>
        /// Both values are fixed here, since the properties have only getters.
        /// </summary>
        internal MoveResult(Vector3 translation, bool removed)
        {
            this.Translation = translation;
            this.Removed = removed;

        }

    }
}
