namespace A {
    /// <summary>
    /// The 1-based solver element numbers of a mesh element: one triangle or the two triangles of
    /// a quadrilateral.
    /// </summary>
    internal class SolverElementNumbers {
        /// <summary>
        /// Holds the solver element numbers.
        /// </summary>
        public int[] Numbers;

        /// <summary>
        /// Constructor for a triangle.
        /// </summary>
        public SolverElementNumbers(int number) {
            Numbers = new int[] { number };
        }

        /// <summary>
        /// Constructor for a quadrilateral split into two triangles.
        /// </summary>
        public SolverElementNumbers(int first, int second) {
            Numbers = new int[] { first, second };
        }
    }
}
