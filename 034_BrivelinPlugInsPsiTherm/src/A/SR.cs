namespace A {
    /// <summary>
    /// Line of a raster (IR) at a coordinate.
    /// </summary>
    internal class SR {
        /// <summary>
        /// Holds the coordinate.
        /// </summary>
        public double Value;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SR(double value) {
            Value = value;
        }
    }
}
