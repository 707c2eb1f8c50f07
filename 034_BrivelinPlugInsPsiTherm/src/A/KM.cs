using System;
using System.Collections.Generic;
using DraraLio;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace A {
    /// <summary>
    /// Element of the 2D mesh: a closed ring of three or more edges.
    /// </summary>
    internal class KM {
        /// <summary>
        /// Holds the edges in ring order.
        /// </summary>
        public WM[] hm;

        /// <summary>
        /// Holds the region (ForeignRegion) the element belongs to.
        /// </summary>
        public object hj;

        /// <summary>
        /// Holds the solver element numbers of the element.
        /// </summary>
        public SolverElementNumbers hk;

        /// <summary>
        /// Holds true for a fixed element, which is not refined and is passed as inactive.
        /// </summary>
        public bool hl;

        /// <summary>
        /// Holds true for a whole grid cell.
        /// </summary>
        public bool hn;

        /// <summary>
        /// Holds true if the element needs a neighbour search although it is a whole cell.
        /// </summary>
        public bool ho;

        /// <summary>
        /// Holds the grid row.
        /// </summary>
        public int hq;

        /// <summary>
        /// Holds the grid column.
        /// </summary>
        public int hr;

        /// <summary>
        /// Holds the area.
        /// </summary>
        public double hs;

        /// <summary>
        /// Holds the sort value.
        /// </summary>
        public double ht;

        /// <summary>
        /// Holds the number of splits that led to the element.
        /// </summary>
        private int level;

        /// <summary>
        /// Constructor for an element with the given number of edges, set later.
        /// </summary>
        public KM(ForeignRegion region, int count) {
            hj = region;
            hm = new WM[count];
        }

        /// <summary>
        /// Constructor for a triangle.
        /// </summary>
        public KM(ForeignRegion region, WM edge1, WM edge2, WM edge3) {
            hj = region;
            hm = new WM[3];
            this[0] = edge1;
            this[1] = edge2;
            this[2] = edge3;
        }

        /// <summary>
        /// Constructor for a quadrilateral.
        /// </summary>
        public KM(ForeignRegion region, WM edge1, WM edge2, WM edge3, WM edge4) {
            hj = region;
            hm = new WM[4];
            this[0] = edge1;
            this[1] = edge2;
            this[2] = edge3;
            this[3] = edge4;
        }

        /// <summary>
        /// Gets or sets an edge; a set edge belongs to this element.
        /// </summary>
        public WM this[int index] {
            get { return hm[index]; }
            set {
                hm[index] = value;
                value.he = this;
            }
        }

        /// <summary>
        /// Sets the grid column and row.
        /// </summary>
        public void L(int column, int row) {
            hr = column;
            hq = row;
        }

        /// <summary>
        /// Sets the grid column and row and whether a neighbour search is needed.
        /// </summary>
        public void L(int column, int row, bool searchNeighbours) {
            L(column, row);
            ho = searchNeighbours;
        }

        /// <summary>
        /// Returns the polygon through the start nodes of the edges.
        /// </summary>
        public Poly2 L() {
            Poly2 polygon = new Poly2();
            foreach (WM edge in hm) {
                polygon.Points.Add(edge.hc.L());
            }

            return polygon;
        }

        /// <summary>
        /// Returns true if the square of the longest edge exceeds ratio times the area.
        /// </summary>
        public bool L(double ratio, double area) {
            double longest = 0;
            foreach (WM edge in hm) {
                longest = Math.Max(longest, edge.hg);
            }

            return longest * longest > ratio * area;
        }

        /// <summary>
        /// Splits the element at the nodes of the other edges that lie inside its edges on the
        /// given edge's line; returns the parts, or the element itself if nothing splits it.
        /// </summary>
        public List<KM> L(WM edge, List<WM> others) {
            List<KM> parts = new List<KM>();
            List<MeshNode> ring = new List<MeshNode>();
            bool split = false;
            foreach (WM own in hm) {
                ring.Add(own.hc);
                if (!edge.U(own)) {
                    continue;
                }

                List<MeshNode> inner = new List<MeshNode>();
                List<double> positions = new List<double>();
                foreach (WM other in others) {
                    foreach (MeshNode node in new MeshNode[] { other.hc, other.hd }) {
                        double t = own.L(node);
                        if (t * own.hg <= LR.ir || (1 - t) * own.hg <= LR.ir || inner.Contains(node)) {
                            continue;
                        }

                        double px = own.hc.F + t * (own.hd.F - own.hc.F);
                        double py = own.hc.U + t * (own.hd.U - own.hc.U);
                        if (!node.L(px, py, LR.ir)) {
                            continue;
                        }

                        int index = 0;
                        while (index < positions.Count && positions[index] < t) {
                            index++;
                        }

                        positions.Insert(index, t);
                        inner.Insert(index, node);
                    }
                }

                if (inner.Count > 0) {
                    ring.AddRange(inner);
                    split = true;
                }
            }

            if (!split) {
                parts.Add(this);
                return parts;
            }

            // The ring is fanned from the corner farthest from the split edge's line, so no part
            // degenerates.
            Vector2 direction = edge.L();
            double length = Math.Max(edge.hg, 1e-30);
            int apex = 0;
            double farthest = -1;
            for (int i = 0; i < ring.Count; i++) {
                double distance = Math.Abs(direction.CrossProduct(ring[i].L() - edge.hc.L())) / length;
                if (distance > farthest) {
                    farthest = distance;
                    apex = i;
                }
            }

            List<WM> outer = new List<WM>();
            foreach (WM own in hm) {
                if (own.hf != null) {
                    outer.Add(own.hf);
                }
            }

            outer.AddRange(others);
            WM previous = null;
            for (int i = 1; i < ring.Count - 1; i++) {
                MeshNode a = ring[apex];
                MeshNode b = ring[(apex + i) % ring.Count];
                MeshNode c = ring[(apex + i + 1) % ring.Count];
                KM part = new KM((ForeignRegion)hj, new WM(a, b, a.atb(b)), new WM(b, c, b.atb(c)), new WM(c, a, c.atb(a)));
                part.hl = hl;
                part.hr = hr;
                part.hq = hq;
                part.level = level + 1;
                part.hs = part.asq();
                if (previous != null) {
                    part.hm[0].hf = previous;
                    previous.hf = part.hm[0];
                }

                foreach (WM partEdge in part.hm) {
                    foreach (WM candidate in outer) {
                        if (partEdge.L(candidate)) {
                            partEdge.hf = candidate;
                            candidate.hf = partEdge;
                            break;
                        }
                    }
                }

                previous = part.hm[2];
                parts.Add(part);
            }

            return parts;
        }

        /// <summary>
        /// Refreshes edge lengths and area after nodes have moved.
        /// </summary>
        public void F() {
            foreach (WM edge in hm) {
                edge.asp();
            }

            hs = asq();
        }

        /// <summary>
        /// Returns the area.
        /// </summary>
        public double asq() {
            double sum = 0;
            for (int i = 0; i < hm.Length; i++) {
                MeshNode a = hm[i].hc;
                MeshNode b = hm[(i + 1) % hm.Length].hc;
                sum += a.F * b.U - b.F * a.U;
            }

            return Math.Abs(sum) / 2;
        }

        /// <summary>
        /// Returns the mean solved temperature of the element's nodes.
        /// </summary>
        public double GetTemperature(HeatConduction2D fem) {
            double sum = 0;
            foreach (WM edge in hm) {
                sum += fem.GetTemperature(edge.hc.jb + 1);
            }

            return sum / hm.Length;
        }

        /// <summary>
        /// Gives the coldest solved temperature of the element's nodes, the element area and its
        /// longest edge; false if the element has no nodes.
        /// </summary>
        public bool GetMinTemperatureOfFace(HeatConduction2D fem, ref double minTemperature, ref double area, ref double distance) {
            if (hm == null || hm.Length == 0) {
                return false;
            }

            minTemperature = double.MaxValue;
            distance = 0;
            foreach (WM edge in hm) {
                minTemperature = Math.Min(minTemperature, fem.GetTemperature(edge.hc.jb + 1));
                distance = Math.Max(distance, edge.hc.atb(edge.hd));
            }

            area = asq();
            return true;
        }

        /// <summary>
        /// Returns the number of splits that led to the element.
        /// </summary>
        public int asr() {
            return level;
        }
    }
}
