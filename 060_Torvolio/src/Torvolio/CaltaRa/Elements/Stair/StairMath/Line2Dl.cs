/*
 * Represents a 2D segment for stair geometry that adds a front-edge flag and an active flag to the
 * base line, along with helpers to read and rescale its endpoints and a test for whether two
 * segments cross. Copying goes through CopyValuesFromEdge, so both flags travel with the geometry.
 * Line2DlCollection is a typed list of these segments.
 */
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CySolid;
using Torvolio.CaltaRa.Elements;
using ab;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath {
    internal class Line2Dl : Line2 {
        private const double TOLERANCE = 1E-08;
        public bool mIsFrontEdge = false;
        public bool mActive = true;

        public Line2Dl() {
        }
        public Line2Dl(Vector2 p1, Vector2 p2) : base(p1, p2) {
        }
        /// <summary>
        /// Begins from the parameterless base state, then takes both the geometry and the two flags
        /// from s.
        /// </summary>
        public Line2Dl(Line2Dl s) {
            CopyValuesFromEdge(s);
        }
        public override object Clone() {
            return new Line2Dl(this);
        }
        /// <summary>
        /// CopyValuesFrom copies the endpoints; the two flags are copied separately after it.
        /// </summary>
        public void CopyValuesFromEdge(Line2Dl source) {
            this.CopyValuesFrom(source);
            this.mActive = source.mActive;
            this.mIsFrontEdge = source.mIsFrontEdge;
        }
        /// <summary>
        /// Keeps p1 fixed and moves p2 along the current direction so the length becomes dL. For
        /// example, p1 (0,0), p2 (3,4) and dL 10 give d 5 and p2 (6,8). A negative dL puts p2 on
        /// the other side of p1. A segment shorter than TOLERANCE has no direction and is left
        /// unchanged.
        /// </summary>
        public void SetLenghtP1_P2(double dL) {
            double dx, dy;
            dx = this.x2 - this.x1;
            dy = this.y2 - this.y1;
            double d = Util.Sqrt(dx * dx + dy * dy);
            if (d < TOLERANCE) {
                return;
            }
            this.x2 = x1 + dx * dL / d;
            this.y2 = y1 + dy * dL / d;
        }
        public double GetLenght() {
            double dy = y2 - y1;
            double dx = x2 - x1;

            return Util.Sqrt(dx * dx + dy * dy);
        }
        public void GetProjektionen(out double dX, out double dY) {
            dX = x2 - x1;
            dY = y2 - y1;
        }


        public double x1 {
            get {
                return p1.x;
            }
            set {
                p1.x = value;
            }
        }
        public double y1 {
            get {
                return p1.y;
            }
            set {
                p1.y = value;
            }
        }
        public double x2 {
            get {
                return p2.x;
            }
            set {
                p2.x = value;
            }
        }
        public double y2 {
            get {
                return p2.y;
            }
            set {
                p2.y = value;
            }

        }

        /// <summary>
        /// Segments that share an endpoint within TOLERANCE never count as crossing, even if they
        /// also overlap elsewhere.
        /// </summary>
        public static bool bCrossStrecke(Line2Dl S1, Line2Dl S2) {
            if (S1.p1.GetDistanceTo(S2.p2) < TOLERANCE){ return false; }
            if (S1.p2.GetDistanceTo(S2.p2) < TOLERANCE){ return false; }
            if (S1.p1.GetDistanceTo(S2.p1) < TOLERANCE){ return false; }
            if (S1.p2.GetDistanceTo(S2.p1) < TOLERANCE){ return false; }
             Vector2 P = new Vector2();
            // IntersectLine writes the meeting point into P. Unless the result is Undefined, P
            // must also lie on both segments within TOLERANCE.
            if (S1.IntersectLine(S2, P) != Line2.IntersectLineResult.Undefined) {
                if ((ab.UsefulFormulas.IsOnLine(P, S1, TOLERANCE)) && (ab.UsefulFormulas.IsOnLine(P, S2, TOLERANCE))) {
                    return true;
                }
            }
            return false;
        }
    }
    internal class Line2DlCollection : System.Collections.CollectionBase
    {
        public int Add(Line2Dl p) { return List.Add(p); }

        /// <summary>
        /// Adds the same Line2Dl instances, not clones.
        /// </summary>
        public void AddRange(Line2DlCollection pcol) {
            foreach (Line2Dl line in pcol) {
                List.Add(line);
            }
        }

        public Line2Dl this[int i] {
            get {
                return (Line2Dl)List[i];
            }
            set {
                List[i] = value;
            }
        }
    }
}
