using System;
using Torvolio.CyMath;

namespace A {
    /// <summary>
    /// Edge of a mesh element, from node hc to node hd.
    /// </summary>
    internal class WM {
        /// <summary>
        /// Holds the start node.
        /// </summary>
        public MeshNode hc;

        /// <summary>
        /// Holds the end node.
        /// </summary>
        public MeshNode hd;

        /// <summary>
        /// Holds the element the edge belongs to.
        /// </summary>
        public KM he;

        /// <summary>
        /// Holds the same edge of the neighbouring element, or null on an open edge.
        /// </summary>
        public WM hf;

        /// <summary>
        /// Holds the edge length.
        /// </summary>
        public double hg;

        /// <summary>
        /// Holds the next edge along the contour.
        /// </summary>
        public WM hh;

        /// <summary>
        /// Holds the previous edge along the contour.
        /// </summary>
        public WM hi;

        /// <summary>
        /// Constructor.
        /// </summary>
        public WM(MeshNode start, MeshNode end, double length) {
            hc = start;
            hd = end;
            hg = length;
        }

        /// <summary>
        /// Returns true if the other edge runs between the same points in the opposite direction
        /// (tolerance LR.ir), as the shared edge of a neighbouring element does.
        /// </summary>
        public bool L(WM other) {
            return L(other, LR.ir);
        }

        /// <summary>
        /// Returns true if the other edge runs between the same points in the opposite direction.
        /// </summary>
        public bool L(WM other, double tolerance) {
            return hc.L(other.hd, tolerance) && hd.L(other.hc, tolerance);
        }

        /// <summary>
        /// Returns the vector from start to end node.
        /// </summary>
        public Vector2 L() {
            return new Vector2(hd.F - hc.F, hd.U - hc.U);
        }

        /// <summary>
        /// Returns the position of the node's projection on the edge as a fraction of the edge
        /// (0 at the start, 1 at the end).
        /// </summary>
        public double L(MeshNode node) {
            double dx = hd.F - hc.F;
            double dy = hd.U - hc.U;
            double square = dx * dx + dy * dy;
            if (square < 1e-30) {
                return 0;
            }

            return ((node.F - hc.F) * dx + (node.U - hc.U) * dy) / square;
        }

        /// <summary>
        /// Returns true if the other edge lies on this edge (both its nodes within LR.ir of it).
        /// </summary>
        public bool U(WM other) {
            return IsOnEdge(other.hc) && IsOnEdge(other.hd);
        }

        /// <summary>
        /// Recomputes the edge length from the nodes.
        /// </summary>
        public void asp() {
            hg = hc.atb(hd);
        }

        /// <summary>
        /// Returns true if the node lies on the edge (tolerance LR.ir).
        /// </summary>
        private bool IsOnEdge(MeshNode node) {
            double t = L(node);
            if (t < -LR.ir || t > 1 + LR.ir) {
                return false;
            }

            double px = hc.F + t * (hd.F - hc.F);
            double py = hc.U + t * (hd.U - hc.U);
            return node.L(px, py, LR.ir);
        }
    }
}
