using System;
using Torvolio.CyMath;

namespace A {
    /// <summary>
    /// Position and position tests of a mesh node (<see cref="MeshNode"/>). The code calls these methods
    /// under the names that MeshNode also uses for its fields (L, F); C# keeps a field and a method of one
    /// name apart only across a base class, so the methods sit here.
    /// </summary>
    internal abstract class MeshNodeBase {
        /// <summary>
        /// Holds the x coordinate.
        /// </summary>
        protected double x;

        /// <summary>
        /// Holds the y coordinate.
        /// </summary>
        protected double y;

        /// <summary>
        /// Constructor.
        /// </summary>
        protected MeshNodeBase(double x, double y) {
            this.x = x;
            this.y = y;
        }

        /// <summary>
        /// Gets or sets a coordinate: 1 is x, 2 is y.
        /// </summary>
        public double this[int index] {
            get {
                switch (index) {
                    case 1:
                        return x;
                    case 2:
                        return y;
                    default:
                        throw new ArgumentOutOfRangeException("index");
                }
            }
            set {
                switch (index) {
                    case 1:
                        x = value;
                        break;
                    case 2:
                        y = value;
                        break;
                    default:
                        throw new ArgumentOutOfRangeException("index");
                }
            }
        }

        /// <summary>
        /// Returns true if the node lies within the tolerance of the point.
        /// </summary>
        public bool L(double px, double py, double tolerance) {
            double dx = x - px;
            double dy = y - py;
            return Math.Sqrt(dx * dx + dy * dy) <= tolerance;
        }

        /// <summary>
        /// Returns true if the node lies within the tolerance of the point.
        /// </summary>
        public bool L(Vector2 point, double tolerance) {
            return L(point.x, point.y, tolerance);
        }

        /// <summary>
        /// Returns true if the node lies within the tolerance of the other node.
        /// </summary>
        public bool L(MeshNode other, double tolerance) {
            return L(other.x, other.y, tolerance);
        }

        /// <summary>
        /// Returns the position as a new vector.
        /// </summary>
        public Vector2 L() {
            return new Vector2(x, y);
        }

        /// <summary>
        /// Adds an edge to the node's edge list once.
        /// </summary>
        public void L(WM edge) {
            MeshNode node = (MeshNode)this;
            if (!node.L.Contains(edge)) {
                node.L.Add(edge);
            }
        }

        /// <summary>
        /// Moves the other node onto this node's position.
        /// </summary>
        public void F(MeshNode other) {
            other.atd((MeshNode)this);
        }

        /// <summary>
        /// Returns true if the node lies on the point (tolerance LR.ip).
        /// </summary>
        public bool ate(Vector2 point) {
            return L(point.x, point.y, LR.ip);
        }

        /// <summary>
        /// Returns true if both nodes lie on one point (tolerance LR.ip).
        /// </summary>
        public bool atc(MeshNode other) {
            return L(other.x, other.y, LR.ip);
        }

        /// <summary>
        /// Returns the distance to the other node.
        /// </summary>
        public double atb(MeshNode other) {
            double dx = other.x - x;
            double dy = other.y - y;
            return Math.Sqrt(dx * dx + dy * dy);
        }

        /// <summary>
        /// Copies the position into the given vector.
        /// </summary>
        public void atf(Vector2 point) {
            point.x = x;
            point.y = y;
        }

        /// <summary>
        /// Moves this node onto the other node's position.
        /// </summary>
        public void atd(MeshNode other) {
            x = other.x;
            y = other.y;
        }

        /// <summary>
        /// Returns the extent from the first to the second node.
        /// </summary>
        public static Vector2 ati(MeshNode from, MeshNode to) {
            return new Vector2(to.x - from.x, to.y - from.y);
        }
    }
}
