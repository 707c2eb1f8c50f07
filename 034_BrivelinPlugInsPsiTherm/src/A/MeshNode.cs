using System.Collections.Generic;

namespace A {
    /// <summary>
    /// Node of the 2D mesh.
    /// </summary>
    internal class MeshNode : MeshNodeBase {
        /// <summary>
        /// Holds the edges that meet at the node.
        /// </summary>
        public new List<WM> L = new List<WM>();

        /// <summary>
        /// Holds the grid cell (GridCell) of the grid node.
        /// </summary>
        public object ix;

        /// <summary>
        /// Holds the contour (line or polygon) the node lies on, or null.
        /// </summary>
        public object iy;

        /// <summary>
        /// Holds true if the node sits on a contour vertex.
        /// </summary>
        public bool iz;

        /// <summary>
        /// Holds the node's 0-based index in the mesh node list.
        /// </summary>
        public int jb;

        /// <summary>
        /// Holds the value plotted at the node (temperature or its spread).
        /// </summary>
        public double T;

        /// <summary>
        /// Holds the refinement mark (0: not marked).
        /// </summary>
        public double T1;

        /// <summary>
        /// Holds a value that the calculation keeps at the node (an element of the node, or a
        /// number).
        /// </summary>
        public object Tag;

        /// <summary>
        /// Constructor.
        /// </summary>
        public MeshNode(double x, double y) : base(x, y) {
        }

        /// <summary>
        /// Gets the x coordinate.
        /// </summary>
        public new double F {
            get { return x; }
        }

        /// <summary>
        /// Gets the y coordinate.
        /// </summary>
        public double U {
            get { return y; }
        }
    }
}
