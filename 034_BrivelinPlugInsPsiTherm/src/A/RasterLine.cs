namespace A {
    /// <summary>
    /// Line of a raster (Raster) at a coordinate.
    /// </summary>
    internal class RasterLine {
        /// <summary>
        /// Holds the coordinate.
        /// </summary>
        public double Value;

        /// <summary>
        /// Constructor.
        /// </summary>
        public RasterLine(double value) {
            Value = value;
        }
    }
}
