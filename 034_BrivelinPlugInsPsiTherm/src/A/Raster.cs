namespace A {
    /// <summary>
    /// Raster of x and y lines through the vertices of a contour, used as mesh grid.
    /// </summary>
    internal class Raster : RasterBase {
        /// <summary>
        /// Gets the x coordinates of the lines.
        /// </summary>
        public new double[] F {
            get { return xLines.ConvertAll(line => line.Value).ToArray(); }
        }

        /// <summary>
        /// Gets the y coordinates of the lines.
        /// </summary>
        public new double[] U {
            get { return yLines.ConvertAll(line => line.Value).ToArray(); }
        }
    }
}
