using Torvolio.CyMath;

namespace A {
    /// <summary>
    /// Helpers for placing lettering along a line.
    /// </summary>
    internal static class LetteringHelper {
        /// <summary>
        /// Swaps the two points if the line from the first to the second runs leftwards (or
        /// straight down), so a text along it reads from left to right.
        /// </summary>
        internal static void OrientLeftToRight(ref Vector2 start, ref Vector2 end) {
            double dx = end.x - start.x;
            double dy = end.y - start.y;
            if (dx < -1e-9 || (dx <= 1e-9 && dy < 0)) {
                Vector2 swap = start;
                start = end;
                end = swap;
            }
        }
    }
}
