/*
 * Builds a two-dimensional mesh of KM elements and WM edges for one region bounded by the polygons
 * in Contours, then smooths it. Elements come either from the super element's fixed three- and
 * four-point coordinates or from a regular, raster or plane grid whose cells are clipped against
 * each polygon. Cell sides are linked to their neighbours, and the remaining unlinked sides form
 * the Edges list. Nodes, Edges, gridNodes, nodeCounters and MinElementSize are shared state that
 * each build step clears, replaces or lowers. Smooth works on the Nodes list and the sorted
 * per-node edge lists that PrepareNodes rebuilds from Elements.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

namespace A {
    /// <summary>
    /// Foreign region from a level element with holes.
    /// </summary>
    internal class ForeignRegion {
        /// <summary>
        /// Holds the level element.
        /// </summary>
        public LR LevelElement;

        /// <summary>
        /// Holds the super element if contour is from super element.
        /// </summary>
        public SuperElementBaseProperties SuperElement;

        /// <summary>
        /// Holds the origin polygon set for the outer boundary.
        /// </summary>
        public Poly2ExList Contours;

        /// <summary>
        /// Holds the origin polygon for the outer boundary of the region.
        /// </summary>
        public Poly2Ex OuterContour;

        /// <summary>
        /// Holds the owning object.
        /// </summary>
        public BaseObject Owner;

        /// <summary>
        /// Holds the partial volume.
        /// </summary>
        public List<KM> Elements;

        /// <summary>
        /// Holds the grid nodes (2D array).
        /// </summary>
        private MeshNode[,] gridNodes;

        /// <summary>
        /// Holds the counter structure (2D array).
        /// </summary>
        private int[,] nodeCounters;

        /// <summary>
        /// Holds the section with which this region must align.
        /// </summary>
        public SectionGrid Section;

        /// <summary>
        /// Holds a list of profile points for setting the profile mark.
        /// </summary>
        public List<ProfilePoint> ProfilePoints;

        /// <summary>
        /// Constructor.
        /// </summary>
        public ForeignRegion(SuperElementBaseProperties superElement, Poly2ExList contours, BaseObject owner, LR levelElement) {
            // OuterContour is left null by this overload, so IsOnOuterContour tests every
            // contour's segments and IsBoundaryPoint every contour vertex instead of one outer
            // ring. Elements starts empty, and Edges and Nodes come from their field initialisers.
            SuperElement = superElement;
            Contours = contours;
            Owner = owner;
            LevelElement = levelElement;
            Elements = new List<KM>();
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        public ForeignRegion(SuperElementBaseProperties superElement, Poly2ExList contours, Poly2Ex outerContour, BaseObject owner, LR levelElement) {
            // With an outer contour given, IsOnOuterContour, IsOuterContourPoint and
            // IsBoundaryPoint test only its rings, while the element builders still clip against
            // the polygons in Contours. Transform moves both sets, so they stay in the same frame.
            SuperElement = superElement;
            Contours = contours;
            OuterContour = outerContour;
            Owner = owner;
            LevelElement = levelElement;
            Elements = new List<KM>();
        }

        /// <summary>
        /// Holds an edgelist along the whole outer contour.
        /// </summary>
        public List<WM> Edges = new List<WM>();

        /// <summary>
        /// Holds a list of nodes along the whole outer contour sorted by angle.
        /// </summary>
        public List<MeshNode> Nodes = new List<MeshNode>();

        /// <summary>
        /// Holds the element side distance.
        /// </summary>
        internal Vector2 ElementSize = new Vector2(0.1, 0.1);

        /// <summary>
        /// Holds the smallest element size.
        /// </summary>
        public double MinElementSize = 0.0333;

        /// <summary>
        /// Returns true if a contour is a fix element.
        /// </summary>
        public bool IsFixElement {
            get {
                // A region counts as fixed only when SuperElement is set and either the owner is a
                // PsiModuleElement or FixElements holds at least one entry. A null FixElements
                // list with any other owner gives false. The flag routes CreateEdges to the fixed
                // path, shrinks GetElementSize by a quarter, and makes PrepareNodes, SmoothNodes
                // and Smooth return at once.
                if (SuperElement != null) {
                    if (Owner is PsiModuleElement) {
                        return true;
                    }

                    if (SuperElement.FixElements != null) {
                        if (SuperElement.FixElements.Count > 0) {
                            return true;
                        }
                    }
                }

                return false;
            }
        }

        /// <summary>
        /// Returns the fillrate of a poly2ex.
        /// </summary>
        public double GetFillRate(Poly2Ex polygon) {
            // The rate is the first ring's area divided by half its length, so holes are ignored
            // and Area is used as returned, without Math.Abs. For a 2 by 1 rectangle the area 2
            // over half of the length 6 gives 0.667. When half the length is 1e-5 or less, the
            // 1e99 sentinel is returned instead of dividing.
            double rate = 1e99;
            double area = polygon.Contours[0].Area;
            double halfLength = polygon.Contours[0].Length;
            halfLength /= 2;
            if (halfLength > 1e-5) {
                rate = area / halfLength;
            }

            return rate;
        }

        /// <summary>
        /// Returns the fillrate of a poly2ExList.
        /// </summary>
        public double GetFillRate() {
            // Areas and lengths of each polygon's first ring are summed before dividing. Two 1 by
            // 1 squares therefore give 2 / (8 / 2) = 0.5, the same as either square alone. An
            // empty Contours list leaves halfLength at 0 and returns 1e99.
            double rate = 1e99;
            double area = 0;
            double halfLength = 0;
            foreach (Poly2Ex contour in Contours) {
                area += contour.Contours[0].Area;
                halfLength += contour.Contours[0].Length;
            }

            halfLength /= 2;
            if (halfLength > 1e-5) {
                rate = area / halfLength;
            }

            return rate;
        }

        /// <summary>
        /// Returns the side lenghts of an rectangle with the same area.
        /// </summary>
        public static Vector2 GetEquivalentRectangle(Poly2 polygon) {
            // The returned sides keep the bounding box's aspect ratio but multiply to the absolute
            // polygon area. A triangle with a 4 by 1 box and area 2 gives sqrt(2*4) = 2.83 and
            // sqrt(2*0.25) = 0.71. When either box side is 1e-6 or less, the box sides are
            // returned unchanged, which avoids dividing by a near-zero width or height.
            BBox2 box = polygon.GetBBox();
            double width = box.Width;
            double height = box.Height;
            if (Math.Abs(width) > 1e-6) {
                if (Math.Abs(height) > 1e-6) {
                    double area = Math.Abs(polygon.Area);
                    double equalWidth = Math.Sqrt(area * (width / height));
                    double equalHeight = Math.Sqrt(area * (height / width));
                    return new Vector2(equalWidth, equalHeight);
                }
            }

            return new Vector2(width, height);
        }

        /// <summary>
        /// Returns an element size based on contour width/height and the parameter Number of Elements.
        /// </summary>
        public double GetElementSize(double factor) {
            double size = 0.1;
            // min and max start at plus and minus 1e99 so that the first bounding box replaces
            // them. The width and height below are therefore the joint extent of all contours.
            Vector2 min = new Vector2(1e+99, 1e+99);
            Vector2 max = new Vector2(-1e+99, -1e+99);
            foreach (Poly2Ex contour in Contours) {
                BBox2 box = contour.GetBBox();
                min.x = Math.Min(min.x, box.min.x);
                min.y = Math.Min(min.y, box.min.y);
                max.x = Math.Max(max.x, box.max.x);
                max.y = Math.Max(max.y, box.max.y);
            }

            // The base size is the super element's size scaled by factor, so SuperElement must be
            // set here. Fixed regions use three quarters of it. The 0.1 assigned above is always
            // replaced at this point.
            size = SuperElement.GetElemSize() * factor;
            if (IsFixElement) {
                size *= 0.75;
            }

            double halfSize = size / 2;
            double width = max.x - min.x;
            double height = max.y - min.y;
            // For modules the budget is 10 by 10 cells. Cell counts start from the bounding box;
            // when they exceed 100, the size is reset to the longer side over 10. It is then
            // reduced in 0.001 steps until the equivalent rectangle of the contours' total
            // absolute area holds at least 100 cells. A positive MaxElementSize, scaled by factor,
            // caps the result afterwards.
            if (SuperElement.IsModule) {
                int maxCount = 10;
                double area = Math.Abs(Contours.Area);
                double equalWidth = Math.Sqrt(area * (width / height));
                double equalHeight = Math.Sqrt(area * (height / width));

                int countX = (int)(width / size);
                int countY = (int)(height / size);
                int count = countX * countY;
                if (count > maxCount * maxCount) {
                    size = Math.Max(width, height) / maxCount;
                    int limit = maxCount * maxCount;
                    do {
                        countX = (int)(equalWidth / size);
                        countY = (int)(equalHeight / size);
                        count = countX * countY;
                        if (count < limit) {
                            size -= 0.001;
                        }
                    } while (count < limit);
                }

                if (SuperElement.MaxElementSize > 1e-6) {
                    size = Math.Min(size, SuperElement.MaxElementSize * factor);
                }
            } else {
                // When the size exceeds half of either side, it is replaced by the larger of half
                // the requested size and half the shorter side. For a 1 by 0.3 region and a size
                // of 0.4, halfMin is 0.15 and halfSize is 0.2, giving 0.2.
                if (size > width / 2 || size > height / 2) {
                    double halfMin = Math.Min(width, height) / 2;
                    size = Math.Max(halfSize, halfMin);
                }

                // Each direction counts at least two cells even when the size is larger than the
                // side. The per-side budget is 40, or 12 when the mesh density is gross.
                int countX = Math.Max(2, (int)(width / size));
                int countY = Math.Max(2, (int)(height / size));
                int count = countX * countY;
                int maxCount = 40;
                if (SuperElement.IsModule) {
                    maxCount = 15;
                } else if (SuperElement.MeshDensity == eSuperEleMeshDensity.gross) {
                    maxCount = 12;
                }

                // When the cell count exceeds the budget, the size restarts at the longer side
                // over maxCount and shrinks by 0.001 until the count reaches the budget. For a 1
                // by 0.5 region at size 0.01 with a budget of 40: 100*50 = 5000 exceeds 1600, so
                // the size becomes 0.025 (40*20 = 800). Stepping down then stops at about 0.017,
                // where 58*29 = 1682.
                if (count > maxCount * maxCount) {
                    size = Math.Max(width, height) / maxCount;
                    int limit = maxCount * maxCount;
                    do {
                        countX = (int)(width / size);
                        countY = (int)(height / size);
                        count = countX * countY;
                        if (count < limit) {
                            size -= 0.001;
                        }
                    } while (count < limit);
                }
            }

            return size;
        }

        /// <summary>
        /// Returns a node.
        /// </summary>
        public MeshNode AddNode(double x, double y) {
            // Nodes are appended without a duplicate check. The GetNode overloads and
            // GetMatchingNode call this only after their search fails.
            MeshNode node = new MeshNode(x, y);
            Nodes.Add(node);
            return node;
        }

        /// <summary>
        /// Returns the length of the given dimension of the node grid.
        /// </summary>
        public int GetGridLength(int dimension) {
            // gridNodes is indexed [column, row], so dimension 0 counts node columns and dimension
            // 1 node rows, each one more than the cell count. A grid from InitializeGrid or
            // CreateSectionElements must exist first.
            return gridNodes.GetLength(dimension);
        }

        /// <summary>
        /// Increments the counter of a grid node.
        /// </summary>
        public void IncrementCounter(int column, int row) {
            try {
                // Indices outside nodeCounters, or a counter array not yet created, end in the
                // empty catch, so the call then has no effect.
                nodeCounters[column, row]++;
            } catch {
            }
        }

        /// <summary>
        /// Returns the counter of a grid node.
        /// </summary>
        public int GetCounter(int column, int row) {
            try {
                // Negative indices, an index past the end and a missing array all return 99999.
                // Callers therefore see positions outside the grid as a large count rather than as
                // zero.
                if (column < 0) {
                    return 99999;
                }

                if (row < 0) {
                    return 99999;
                }

                return nodeCounters[column, row];
            } catch {
                return 99999;
            }
        }

        /// <summary>
        /// Returns a node.
        /// </summary>
        public MeshNode GetNode(double x, double y, double tolerance) {
            // Lookup is a linear scan that returns the first node whose L test accepts x and y
            // within the tolerance, so points that close together share one node object. A new
            // node is created only on a miss, and the cost per lookup grows with the size of
            // Nodes.
            foreach (MeshNode node in Nodes) {
                if (node.L(x, y, tolerance)) {
                    return node;
                }
            }

            return AddNode(x, y);
        }

        /// <summary>
        /// Returns a node.
        /// </summary>
        public MeshNode GetNode(Vector2 point) {
            // Same first-match scan, but using ate, which takes no tolerance argument.
            // FindCornerNode reaches this overload for clipped points that are not cell corners,
            // so such points are reused across clip parts while Nodes is not cleared.
            foreach (MeshNode node in Nodes) {
                if (node.ate(point)) {
                    return node;
                }
            }

            return AddNode(point.x, point.y);
        }

        /// <summary>
        /// Returns a node.
        /// </summary>
        public MeshNode GetMatchingNode(MeshNode other) {
            // Matching uses atc against other. On a miss, a new node is built from indexer values
            // 1 and 2 of other rather than reusing other itself. PrepareNodes relies on this to
            // collapse coincident edge start nodes into one object per position.
            foreach (MeshNode node in Nodes) {
                if (node.atc(other)) {
                    return node;
                }
            }

            return AddNode(other[1], other[2]);
        }

        /// <summary>
        /// Returns true if the point is on a contour of the polyex.
        /// </summary>
        public bool IsOnContour(Vector2 point, Poly2Ex polygon) {
            // Every ring of the polygon, holes included, is walked as a closed loop: the modulo
            // pairs the last point with the first, so a ring of n points gives n segments. The
            // method returns at the first segment that OnLineSegment accepts.
            foreach (Poly2 ring in polygon.Contours) {
                for (int i = 0; i < ring.Points.Count; i++) {
                    int next = (i + 1) % ring.Points.Count;
                    if (point.OnLineSegment(ring.Points[i], ring.Points[next])) {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Returns true if the point is on a contour by comparing against other contours.
        /// </summary>
        public bool IsOnAnyContour(Vector2 point) {
            // Uses the same closed-ring segment test as IsOnContour, extended over every polygon
            // in Contours. An empty Contours list returns false.
            foreach (Poly2Ex contour in Contours) {
                foreach (Poly2 ring in contour.Contours) {
                    for (int i = 0; i < ring.Points.Count; i++) {
                        int next = (i + 1) % ring.Points.Count;
                        if (point.OnLineSegment(ring.Points[i], ring.Points[next])) {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Returns true if the point is on a contour.
        /// </summary>
        public bool IsOnOuterContour(Vector2 point) {
            // Without an outer contour this falls back to every ring of every polygon in Contours,
            // so hole boundaries count as well.
            if (OuterContour == null) {
                return IsOnAnyContour(point);
            }

            foreach (Poly2 ring in OuterContour.Contours) {
                for (int i = 0; i < ring.Points.Count; i++) {
                    int next = (i + 1) % ring.Points.Count;
                    if (point.OnLineSegment(ring.Points[i], ring.Points[next])) {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Returns true if the point is a node of the polyex.
        /// </summary>
        public bool IsContourPoint(Vector2 point) {
            // Compares only against ring vertices, with a fixed 1e-8 NearEqual tolerance, so a
            // point in the middle of a segment returns false. IsOnAnyContour is the segment
            // variant.
            foreach (Poly2Ex contour in Contours) {
                foreach (Poly2 ring in contour.Contours) {
                    foreach (Vector2 corner in ring.Points) {
                        if (corner.NearEqual(point, 1e-8)) {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Returns true if the point is a node.
        /// </summary>
        public bool IsOuterContourPoint(Vector2 point) {
            // Returns false whenever OuterContour is null, unlike IsOnOuterContour, which falls
            // back to all contours.
            if (OuterContour != null) {
                foreach (Poly2 ring in OuterContour.Contours) {
                    foreach (Vector2 corner in ring.Points) {
                        if (corner.NearEqual(point, 1e-8)) {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Returns true if the point is a node.
        /// </summary>
        public bool IsBoundaryPoint(Vector2 point) {
            // With an outer contour, only its vertices count. Otherwise this is the same vertex
            // scan as IsContourPoint over every polygon in Contours.
            if (OuterContour != null) {
                return IsOuterContourPoint(point);
            }

            foreach (Poly2Ex contour in Contours) {
                foreach (Poly2 ring in contour.Contours) {
                    foreach (Vector2 corner in ring.Points) {
                        if (corner.NearEqual(point, 1e-8)) {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Transforms the contour by the given matrix.
        /// </summary>
        internal void Transform(Matrix4 matrix) {
            // The fixed element coordinates are transformed together with the contours, so
            // CreateFixedElements later reads them in the same frame. SuperElement must be
            // non-null here, while a null Contours or OuterContour is skipped. Each ring of
            // OuterContour is transformed on its own.
            SuperElement.FixElementsTransform(matrix);
            if (Contours != null) {
                foreach (Poly2Ex contour in Contours) {
                    contour.Transform(matrix);
                }
            }

            if (OuterContour != null) {
                foreach (Poly2 ring in OuterContour.Contours) {
                    ring.Transform(matrix);
                }
            }
        }

        /// <summary>
        /// Creates the edgelist for the wall from the 2D-mesh.
        /// </summary>
        public void CreateEdges(List<KM> elements) {
            // Edges is emptied first, so each call replaces the boundary edge list, while the
            // elements list is only appended to. Owners that are not ISuperElement leave Edges
            // empty and add no elements.
            Edges.Clear();
            ISuperElement superElement = Owner as ISuperElement;
            if (superElement == null) {
                return;
            }

            if (IsFixElement) {
                foreach (Poly2Ex contour in Contours) {
                    bool created = CreateFixedElements(contour, elements, Edges);
                    return;
                }
            } else {
                // Non-fixed owners whose IsHole() returns true get no elements. Any other owner
                // has each polygon meshed by grid clipping, and the unlinked edges of every
                // polygon are appended to Edges.
                if (!superElement.IsHole()) {
                    foreach (Poly2Ex contour in Contours) {
                        CreateGridElements(contour, elements, Edges);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the edge from the list that starts where the given edge ends.
        /// </summary>
        private static WM FindNextEdge(WM edge, List<WM> candidates) {
            // Matches edge.hd against a candidate's hc using atc and returns the first hit, so
            // when several candidates meet at one node, list order decides. Returns null when
            // nothing matches.
            foreach (WM candidate in candidates) {
                if (edge.hd.atc(candidate.hc)) {
                    return candidate;
                }
            }

            return null;
        }

        /// <summary>
        /// Returns the edge from the list that ends where the given edge starts.
        /// </summary>
        private static WM FindPreviousEdge(WM edge, List<WM> candidates) {
            // Mirror of FindNextEdge: edge.hc is compared with each candidate's hd, the first hit
            // wins, and null means no match.
            foreach (WM candidate in candidates) {
                if (edge.hc.atc(candidate.hd)) {
                    return candidate;
                }
            }

            return null;
        }

        /// <summary>
        /// Restore for each edge its connecticon to the next edge  (to have easy access).
        /// </summary>
        public void ConnectEdges() {
            // open starts as a copy of Edges and loses each edge once both hh and hi are set, so
            // later searches skip edges already linked on both sides. Links are written on both
            // edges, which lets a later edge find its hi or hh already set and skip that search.
            List<WM> open = new List<WM>(Edges);

            foreach (WM edge in Edges) {
                // All links are cleared first, so a rerun after Edges changed keeps no stale hh or
                // hi values.
                edge.hh = edge.hi = null;
            }

            foreach (WM edge in Edges) {
                if (edge.hh == null) {
                    WM next = FindNextEdge(edge, open);

                    if (next != null) {
                        edge.hh = next;
                        next.hi = edge;
                    }
                }

                if (edge.hi == null) {
                    WM previous = FindPreviousEdge(edge, open);
                    if (previous != null) {
                        edge.hi = previous;
                        previous.hh = edge;
                    }
                }

                // An edge linked on one side only, such as the end of an open chain, stays in open
                // and remains a candidate for later searches.
                if (edge.hh != null && edge.hi != null) {
                    if (open.Contains(edge)) {
                        bool removed = open.Remove(edge);
                    }
                }
            }
        }

        /// <summary>
        /// Returns an edge between the nodes.
        /// </summary>
        private WM CreateEdge(MeshNode node1, MeshNode node2, MeshNode node3, MeshNode node4, Vector2 start, Vector2 end) {
            // Both end points are resolved to node objects first, preferring the four cell
            // corners, so clipped parts share corner nodes with whole neighbour cells. The edge
            // length is taken from atb between the two nodes, not from the two points.
            MeshNode startNode = FindCornerNode(node1, node2, node3, node4, start);
            MeshNode endNode = FindCornerNode(node1, node2, node3, node4, end);
            return new WM(startNode, endNode, startNode.atb(endNode));
        }

        /// <summary>
        /// Returns the node for a given position.
        /// </summary>
        private MeshNode FindCornerNode(MeshNode node1, MeshNode node2, MeshNode node3, MeshNode node4, Vector2 point) {
            MeshNode node;
            // Corners are tested in order node1 to node4 with ate, and the first match wins. Any
            // other point, such as a clip intersection on a cell side, goes through GetNode and is
            // therefore shared through the Nodes list with the parts of the adjacent cell.
            if (node1.ate(point)) {
                node = node1;
            } else if (node2.ate(point)) {
                node = node2;
            } else if (node3.ate(point)) {
                node = node3;
            } else if (node4.ate(point)) {
                node = node4;
            } else {
                node = GetNode(point);
            }

            return node;
        }

        /// <summary>
        /// Returns an edgelist from the polyex.
        /// </summary>
        private bool CreateFixedElements(Poly2Ex polygon, List<KM> elements, List<WM> edges) {
            // Only polygons tagged with a PsiModuleElement are built from FixElements, and any
            // other tag returns false before Nodes is touched. Nodes is then cleared, so node
            // sharing below spans only the fixed elements of this call.
            if (!(polygon.Tag is PsiModuleElement)) {
                return false;
            }

            Nodes.Clear();
            List<KM> fixedElements = new List<KM>();
            // Coordinates closer than this tolerance, which scales with LR.iv, are merged into one
            // node by GetNode.
            double tolerance = 0.000001 * LR.iv;
            foreach (FemEleCoords fixElement in SuperElement.FixElements) {
                // Only fixed entries with three or four coordinates are built, and any other count
                // is skipped. Both kinds get hn and hl set to true.
                if (fixElement.Coords.Length == 3) {
                    MeshNode node1 = GetNode(fixElement.Coords[0].x, fixElement.Coords[0].y, tolerance);
                    MeshNode node2 = GetNode(fixElement.Coords[1].x, fixElement.Coords[1].y, tolerance);
                    MeshNode node3 = GetNode(fixElement.Coords[2].x, fixElement.Coords[2].y, tolerance);
                    double length1 = fixElement.Coords[0].GetDistanceTo(fixElement.Coords[1]);
                    double length2 = fixElement.Coords[1].GetDistanceTo(fixElement.Coords[2]);
                    double length3 = fixElement.Coords[2].GetDistanceTo(fixElement.Coords[0]);
                    WM edge1 = new WM(node1, node2, length1);
                    WM edge2 = new WM(node2, node3, length2);
                    WM edge3 = new WM(node3, node1, length3);
                    KM triangle = new KM(this, edge1, edge2, edge3);
                    triangle.hn = true;
                    triangle.hl = true;
                    // Triangles whose asq magnitude does not exceed half the squared tolerance are
                    // dropped; for quads the bound is the full squared tolerance. A tolerance of
                    // 1e-6 gives bounds of 5e-13 and 1e-12.
                    if (Math.Abs(triangle.asq()) > tolerance * tolerance * 0.5) {
                        fixedElements.Add(triangle);
                    }
                } else if (fixElement.Coords.Length == 4) {
                    MeshNode node1 = GetNode(fixElement.Coords[0].x, fixElement.Coords[0].y, tolerance);
                    MeshNode node2 = GetNode(fixElement.Coords[1].x, fixElement.Coords[1].y, tolerance);
                    MeshNode node3 = GetNode(fixElement.Coords[2].x, fixElement.Coords[2].y, tolerance);
                    MeshNode node4 = GetNode(fixElement.Coords[3].x, fixElement.Coords[3].y, tolerance);
                    double length1 = fixElement.Coords[0].GetDistanceTo(fixElement.Coords[1]);
                    double length2 = fixElement.Coords[1].GetDistanceTo(fixElement.Coords[2]);
                    double length3 = fixElement.Coords[2].GetDistanceTo(fixElement.Coords[3]);
                    double length4 = fixElement.Coords[3].GetDistanceTo(fixElement.Coords[0]);
                    WM edge1 = new WM(node1, node2, length1);
                    WM edge2 = new WM(node2, node3, length2);
                    WM edge3 = new WM(node3, node4, length3);
                    WM edge4 = new WM(node4, node1, length4);
                    KM quad = new KM(this, edge1, edge2, edge3, edge4);
                    quad.hn = true;
                    quad.hl = true;
                    if (Math.Abs(quad.asq()) > tolerance * tolerance) {
                        fixedElements.Add(quad);
                    }
                }
            }

            // The first pass gives every still-unlinked edge a matching edge from the fixed
            // elements through RegisterEdge, which sets hf on both edges.
            foreach (KM element in fixedElements) {
                for (int i = 0; i < element.hm.Length; i++) {
                    WM edge = element.hm[i];
                    if (edge.hf == null) {
                        RegisterEdge(fixedElements, edge);
                    }
                }
            }

            // Edges still without hf after that pass are checked against this polygon with
            // MarkEdgeNodes. Such an edge joins Edges only when both of its nodes received an iy
            // reference.
            foreach (KM element in fixedElements) {
                for (int i = 0; i < element.hm.Length; i++) {
                    WM edge = element.hm[i];
                    if (edge.hf == null) {
                        MarkEdgeNodes(polygon, edge);
                        if (edge.hc.iy != null && edge.hd.iy != null) {
                            Edges.Add(edge);
                        }
                    }
                }
            }

            elements.AddRange(fixedElements);
            return true;
        }

        /// <summary>
        /// Returns an edgelist from the polyex.
        /// </summary>
        private void CreateGridElements(Poly2Ex polygon, List<KM> elements, List<WM> edges) {
            // Nodes is cleared, so GetNode lookups in this call reuse only nodes made for this
            // polygon. Grid corner nodes live in gridNodes, not in Nodes.
            Nodes.Clear();
            List<KM> cellElements = new List<KM>();
            InitializeGrid(polygon, out double originX, out double originY, out int columns, out int rows);

            // Segments are gathered from every polygon in Contours, not only the one being meshed,
            // so grid nodes can also snap to the vertices and sides of the other polygons.
            List<Line2> lines = new List<Line2>();
            foreach (Poly2Ex contour in Contours) {
                foreach (Poly2 ring in contour.Contours) {
                    for (int i = 0; i < ring.Points.Count; i++) {
                        int next = (i + 1) % ring.Points.Count;
                        Line2 line = new Line2(ring.Points[i], ring.Points[next]);
                        lines.Add(line);
                    }
                }
            }

            Vector2 position = new Vector2();

            // The first snapping pass covers interior nodes only, so the outermost node rows and
            // columns are never moved. A node within MinElementSize of a segment's first point,
            // which is a ring vertex, moves onto that vertex, gets iz set and has iy set to the
            // segment. The search for that node then stops.
            for (int row = 1; row < rows - 1; row++) {
                for (int column = 1; column < columns - 1; column++) {
                    MeshNode node = gridNodes[column, row];
                    foreach (Line2 line in lines) {
                        // These four bound checks form a square window of half-width
                        // MinElementSize around the node, applied before the exact distance is
                        // computed.
                        if (line.p1.x < node[1] - MinElementSize) {
                            continue;
                        }

                        if (line.p1.y < node[2] - MinElementSize) {
                            continue;
                        }

                        if (line.p1.x > node[1] + MinElementSize) {
                            continue;
                        }

                        if (line.p1.y > node[2] + MinElementSize) {
                            continue;
                        }

                        double dx = line.p1.x - node.F;
                        double dy = line.p1.y - node.U;
                        // A vertex inside the square window but outside the circle is skipped;
                        // later vertices are still tested for this node.
                        if (!(Math.Sqrt(dx * dx + dy * dy) < MinElementSize)) {
                            continue;
                        }

                        node[1] = line.p1.x;
                        node[2] = line.p1.y;
                        node.iy = line;
                        node.iz = true;
                        break;
                    }
                }
            }

            // The second pass projects nodes not already placed onto nearby segments. A segment
            // qualifies when its bounding box lies within MinElementSize of the node and the
            // perpendicular foot falls on the segment. The node-to-foot distance must also be
            // above 1e-8 and below MinElementSize. The node then moves to the foot with iy set to
            // the segment, and iz stays false. With MinElementSize 0.025, a node 0.01 from a side
            // moves, and one 0.03 away stays.
            for (int row = 1; row < rows - 1; row++) {
                for (int column = 1; column < columns - 1; column++) {
                    MeshNode node = gridNodes[column, row];
                    if (node.iz || node.iy != null) {
                        continue;
                    }

                    foreach (Line2 line in lines) {
                        if (Math.Max(line.p1.x, line.p2.x) < node[1] - MinElementSize) {
                            continue;
                        }

                        if (Math.Max(line.p1.y, line.p2.y) < node[2] - MinElementSize) {
                            continue;
                        }

                        if (Math.Min(line.p1.x, line.p2.x) > node[1] + MinElementSize) {
                            continue;
                        }

                        if (Math.Min(line.p1.y, line.p2.y) > node[2] + MinElementSize) {
                            continue;
                        }

                        node.atf(position);
                        Vector2 foot = line.PerpendicularPoint(position);
                        if (foot == null) {
                            continue;
                        }

                        if (!line.OnLineSegment(foot)) {
                            continue;
                        }

                        if (Math.Max(line.p1.x, line.p2.x) < foot.x - MinElementSize) {
                            continue;
                        }

                        if (Math.Max(line.p1.y, line.p2.y) < foot.y - MinElementSize) {
                            continue;
                        }

                        if (Math.Min(line.p1.x, line.p2.x) > foot.x + MinElementSize) {
                            continue;
                        }

                        if (Math.Min(line.p1.y, line.p2.y) > foot.y + MinElementSize) {
                            continue;
                        }

                        double distance = position.GetDistanceTo(foot);
                        if (distance > 1e-8 && distance < MinElementSize) {
                            node[1] = foot.x;
                            node[2] = foot.y;
                            node.iy = line;
                            break;
                        }
                    }
                }
            }

            // One cell polygon is built once and reused for every grid cell. Before each clip, its
            // four points are passed to atf of the corner nodes in the order lower-left,
            // lower-right, upper-right, upper-left.
            Poly2 cell = new Poly2();
            cell.AddPoint(new Vector2(originX, originY));
            cell.AddPoint(new Vector2(originX + ElementSize.x, originY));
            cell.AddPoint(new Vector2(originX + ElementSize.x, originY + ElementSize.y));
            cell.AddPoint(new Vector2(originX, originY + ElementSize.y));
            Poly2Ex cellPolygon = new Poly2Ex(cell);
            // cellArea is the nominal ElementSize area, fixed for the whole grid. A cell counts as
            // whole only when its first clip part has this area within 1e-9; for the default 0.1
            // by 0.1 cell that is 0.01.
            double cellArea = ElementSize.x * ElementSize.y;
            List<KM> partialElements = new List<KM>();
            // Cells run over rows and columns, one fewer than the node counts in each direction,
            // so column+1 and row+1 stay inside gridNodes. Each cell's result is stored in ix of
            // its lower-left node.
            for (int row = 0; row < rows; row++) {
                for (int column = 0; column < columns; column++) {
                    MeshNode node1 = gridNodes[column, row];
                    MeshNode node2 = gridNodes[column + 1, row];
                    MeshNode node3 = gridNodes[column + 1, row + 1];
                    MeshNode node4 = gridNodes[column, row + 1];
                    node1.atf(cell.Points[0]);
                    node2.atf(cell.Points[1]);
                    node3.atf(cell.Points[2]);
                    node4.atf(cell.Points[3]);
                    List<Poly2Ex> clipped = Poly2Ex.ClipPoly2Ex(Poly2Clipper.OperationType.INTERSECTION, cellPolygon, polygon);

                    // A null or empty clip result leaves the cell without elements and its ix
                    // unset, which later makes LinkGridCells and AssignElementEdges skip it.
                    if (clipped == null) {
                        continue;
                    }

                    if (clipped.Count > 0) {
                        double clippedArea = Math.Abs(clipped[0].Area);
                        // A whole cell becomes one four-edge element with sides in the fixed order
                        // bottom, right, top, left, and lengths taken from ElementSize.
                        // LinkGridCells is later called with side indices 0 to 3 in that same
                        // order. Whole-cell elements get hn true.
                        if (Math.Abs(cellArea - clippedArea) < 1e-9) {
                            WM bottom = new WM(node1, node2, ElementSize.x);
                            WM right = new WM(node2, node3, ElementSize.y);
                            WM top = new WM(node3, node4, ElementSize.x);
                            WM left = new WM(node4, node1, ElementSize.y);
                            KM element = new KM(this, bottom, right, top, left);
                            element.hn = true;
                            element.L(column, row, false);
                            cellElements.Add(element);
                            gridNodes[column, row].ix = new GridCell(element);
                            continue;
                        }

                        // Every clip part of a partial cell goes into one shared GridCell through
                        // AddElement, using only each part's first ring, so a polygon that splits
                        // the cell yields several elements in that cell.
                        GridCell gridCell = new GridCell();
                        foreach (Poly2Ex part in clipped) {
                            Poly2 partContour = part.Contours[0];
                            AddElement(cellElements, node1, node2, node3, node4, partialElements, row, column, gridCell, partContour);
                        }

                        gridNodes[column, row].ix = gridCell;
                    }
                }
            }

            // Edges between cells are linked in two steps: LinkGridCells joins grid-cell sides,
            // then AssignAdjacentEdges matches partial elements against neighbouring cells and
            // their own cell. Edges still without hf afterwards have their nodes marked against
            // the polygon.
            LinkGridCells(0, 1, 2, 3, columns, rows, gridNodes);
            AssignAdjacentEdges(columns, rows, gridNodes, partialElements, null);
            foreach (KM element in cellElements) {
                for (int i = 0; i < element.hm.Length; i++) {
                    WM edge = element.hm[i];
                    if (edge.hf == null) {
                        MarkEdgeNodes(polygon, edge);
                    }
                }
            }

            // Edges of partial elements shorter than MinElementSize are split into those without
            // hf (free) and those with one (linked). The collapse below runs only when both lists
            // are non-empty. With 0.1 cells and MinElementSize 0.025, a clip that leaves a 0.01
            // strip of a cell gives such short edges.
            List<WM> freeShortEdges = new List<WM>();
            List<WM> linkedShortEdges = new List<WM>();
            foreach (KM element in partialElements) {
                for (int i = 0; i < element.hm.Length; i++) {
                    WM edge = element.hm[i];
                    if (!(edge.hg < MinElementSize)) {
                        continue;
                    }

                    if (edge.hf == null) {
                        freeShortEdges.Add(edge);
                    } else {
                        linkedShortEdges.Add(edge);
                    }
                }
            }

            if (freeShortEdges.Count > 0) {
                if (linkedShortEdges.Count > 0) {
                    List<WM> removedEdges = new List<WM>();
                    List<KM> changedElements = new List<KM>();
                    // The collapse runs in two passes, free short edges first and then linked
                    // ones. Edges removed during an earlier step are skipped.
                    for (int pass = 1; pass < 3; pass++) {
                        List<WM> shortEdges = null;
                        if (pass == 1) {
                            shortEdges = freeShortEdges;
                        }

                        if (pass == 2) {
                            shortEdges = linkedShortEdges;
                        }

                        foreach (WM shortEdge in shortEdges) {
                            if (removedEdges.Contains(shortEdge)) {
                                continue;
                            }

                            // source is the node to be merged away and target the one kept. A node
                            // with iy set is kept over one without. If both or neither have iy,
                            // the node with the shorter L list becomes source. Edges whose two
                            // nodes both have iz are left alone, and so, in the second pass, are
                            // edges whose two nodes both have iy.
                            MeshNode source = shortEdge.hc;
                            MeshNode target = shortEdge.hd;
                            if (source.iy != null && target.iy == null) {
                                source = shortEdge.hd;
                                target = shortEdge.hc;
                            } else if (source.iy == null && target.iy != null) {
                                source = shortEdge.hc;
                                target = shortEdge.hd;
                            } else if (source.L.Count > target.L.Count) {
                                MeshNode swap = source;
                                source = target;
                                target = swap;
                            }

                            if (source.iz && target.iz) {
                                continue;
                            }

                            if (pass == 2) {
                                if (source.iy != null && target.iy != null) {
                                    continue;
                                }
                            }

                            // A node with iz is never merged away: if source has it, the two nodes
                            // swap. This cannot produce a pair in which both have iz, because that
                            // case was skipped above.
                            if (source.iz) {
                                MeshNode swap = source;
                                source = target;
                                target = swap;
                            }

                            // Every edge in source's L that starts or ends at source is redirected
                            // to target. Source's L entries are then merged, without duplicates,
                            // into the list of the redirected end. If no edge was redirected, this
                            // short edge is left as it is.
                            bool moved = false;
                            foreach (WM adjacent in source.L) {
                                if (adjacent.hc.atc(source)) {
                                    adjacent.hc = target;
                                    foreach (WM other in source.L) {
                                        if (!adjacent.hc.L.Contains(other)) {
                                            adjacent.hc.L.Add(other);
                                        }
                                    }

                                    moved = true;
                                }

                                if (adjacent.hd.atc(source)) {
                                    adjacent.hd = target;
                                    foreach (WM other in source.L) {
                                        if (!adjacent.hd.L.Contains(other)) {
                                            adjacent.hd.L.Add(other);
                                        }
                                    }

                                    moved = true;
                                }
                            }

                            if (!moved) {
                                continue;
                            }

                            // Edges around target are re-measured with atb. Any edge that shrank
                            // below 1e-8 is dropped from target's list and recorded as removed.
                            // For the other edges, both end nodes get their contour references
                            // recomputed with a 1e-5 tolerance. Every touched he element is
                            // collected for the clean-up below.
                            List<WM> collapsedEdges = new List<WM>();
                            foreach (WM adjacent in target.L) {
                                adjacent.hg = adjacent.hc.atb(adjacent.hd);
                                if (adjacent.hg < 1e-8) {
                                    collapsedEdges.Add(adjacent);
                                } else {
                                    UpdateNodeContour(adjacent.hc, 1e-5);
                                    UpdateNodeContour(adjacent.hd, 1e-5);
                                }

                                if (!changedElements.Contains(adjacent.he)) {
                                    changedElements.Add(adjacent.he);
                                }
                            }

                            foreach (WM collapsedEdge in collapsedEdges) {
                                removedEdges.Add(collapsedEdge);
                                target.L.Remove(collapsedEdge);
                            }
                        }
                    }

                    // Each changed element drops edges of length 1e-8 or less, clearing their
                    // partner's hf and both node references. An element survives only with more
                    // than two edges left and an absolute L() area of at least 1e-8. A quad that
                    // loses one edge becomes a three-edge element, and a triangle that loses one
                    // is degenerate.
                    List<KM> degenerateElements = new List<KM>();
                    foreach (KM changedElement in changedElements) {
                        List<WM> remainingEdges = new List<WM>();
                        foreach (WM edge in changedElement.hm) {
                            if (edge.hg > 1e-8) {
                                remainingEdges.Add(edge);
                            } else {
                                if (edge.hf != null) {
                                    edge.hf.hf = null;
                                }

                                edge.hc = null;
                                edge.hd = null;
                            }
                        }

                        if (remainingEdges.Count > 2) {
                            if (remainingEdges.Count != changedElement.hm.Length) {
                                changedElement.hm = new WM[remainingEdges.Count];
                                for (int i = 0; i < remainingEdges.Count; i++) {
                                    changedElement.hm[i] = remainingEdges[i];
                                }
                            }

                            if (Math.Abs(changedElement.L().Area) < 1e-8) {
                                degenerateElements.Add(changedElement);
                            }
                        } else {
                            degenerateElements.Add(changedElement);
                        }
                    }

                    // Degenerate elements are taken out of both lists. They are also passed as
                    // excluded to the relinking below, so no remaining element links to them.
                    foreach (KM degenerateElement in degenerateElements) {
                        bool removedFromCells = cellElements.Remove(degenerateElement);
                        bool removedFromParts = partialElements.Remove(degenerateElement);
                    }

                    // All hf links of the remaining elements are cleared so they can be rebuilt
                    // after nodes moved and edges were removed.
                    foreach (KM element in cellElements) {
                        foreach (WM edge in element.hm) {
                            edge.hf = null;
                        }
                    }

                    // Elements listed in interior grid cells whose edge count is no longer four
                    // get hn cleared.
                    for (int row = 1; row < rows - 1; row++) {
                        for (int column = 1; column < columns - 1; column++) {
                            GridCell gridCell = gridNodes[column, row].ix as GridCell;
                            if (gridCell != null) {
                                foreach (KM element in gridCell.hv) {
                                    if (element.hm.Length != 4) {
                                        element.hn = false;
                                    }
                                }
                            }
                        }
                    }

                    LinkGridCells(0, 1, 2, 3, columns, rows, gridNodes);
                    AssignAdjacentEdges(columns, rows, gridNodes, partialElements, degenerateElements);
                }
            }

            // In the final boundary pass, every edge still without hf is marked against the
            // polygon and appended to Edges. All elements of this polygon, whole and partial, are
            // then appended to the caller's list.
            foreach (KM element in cellElements) {
                for (int i = 0; i < element.hm.Length; i++) {
                    WM edge = element.hm[i];
                    if (edge.hf == null) {
                        MarkEdgeNodes(polygon, edge);
                        Edges.Add(edge);
                    }
                }
            }

            elements.AddRange(cellElements);
        }

        /// <summary>
        /// Returns the grid origin and size for a polyex and creates the node grid.
        /// </summary>
        private void InitializeGrid(Poly2Ex polygon, out double originX, out double originY, out int columns, out int rows) {
            // The regular grid starts at the bounding box minimum and adds two cells beyond the
            // truncated count in each direction. A 1.05 wide box with 0.1 cells gives (int)10.5 +
            // 2 = 12 columns and 13 node columns reaching 1.2. Nodes and counters have one more
            // entry than cells in each direction.
            if (!SuperElement.IsModule) {
                BBox2 box = polygon.GetBBox();
                originX = box.min.x;
                originY = box.min.y;
                columns = (int)(box.Width / ElementSize.x) + 2;
                rows = (int)(box.Height / ElementSize.y) + 2;
                // MinElementSize is capped at a quarter of the smaller cell side and is never
                // raised here. With 0.1 cells, the default 0.0333 drops to 0.025 and keeps that
                // value for later calls.
                double quarterSize = Math.Min(ElementSize.x, ElementSize.y) / 4;
                if (MinElementSize > quarterSize) {
                    MinElementSize = quarterSize;
                }

                gridNodes = new MeshNode[columns + 1, rows + 1];
                nodeCounters = new int[columns + 1, rows + 1];
                for (int row = 0; row <= rows; row++) {
                    for (int column = 0; column <= columns; column++) {
                        gridNodes[column, row] = new MeshNode(originX + column * ElementSize.x, originY + row * ElementSize.y);
                        nodeCounters[column, row] = 0;
                    }
                }

                return;
            }

            // For modules, a raster receives the x and y of every polygon vertex through F and U.
            // After raster.U() and raster.P are applied with the smaller ElementSize side, node
            // positions and counts are read from the raster's F and U arrays.
            Raster raster = new Raster();
            foreach (Poly2 ring in polygon.Contours) {
                foreach (Vector2 point in ring.Points) {
                    RasterLine xLine = raster.F(point.x);
                    RasterLine yLine = raster.U(point.y);
                }
            }

            raster.U();
            double minSize = Math.Min(ElementSize.x, ElementSize.y);
            raster.P(minSize, minSize);
            columns = raster.F.Length - 1;
            rows = raster.U.Length - 1;
            originX = raster.F[0];
            originY = raster.U[0];
            gridNodes = new MeshNode[columns + 1, rows + 1];
            nodeCounters = new int[columns + 1, rows + 1];
            for (int row = 0; row <= rows; row++) {
                for (int column = 0; column <= columns; column++) {
                    gridNodes[column, row] = new MeshNode(raster.F[column], raster.U[row]);
                    nodeCounters[column, row] = 0;
                }
            }
        }

        /// <summary>
        /// Creates element and add to the list, also creates nodes if required.
        /// </summary>
        private void AddElement(List<KM> elements, MeshNode node1, MeshNode node2, MeshNode node3, MeshNode node4, List<KM> partialElements, int row, int column, GridCell gridCell, Poly2 contour) {
            // A part with at most four points that is not a concave quad becomes one element with
            // one edge per side, in ring order with the last point joined back to the first. A
            // concave quad, or any part with more than four points, is triangulated instead.
            if (contour.Points.Count <= 4) {
                if (contour.Points.Count == 4 && contour.Concave) {
                    AddTriangles(elements, node1, node2, node3, node4, partialElements, row, column, gridCell, contour);
                    return;
                }

                KM element = new KM(this, contour.Points.Count);
                element.hn = false;
                // Column and row are recorded through L, and hn is set false, as for every element
                // built from a clip part.
                element.L(column, row);
                for (int i = 0; i < contour.Points.Count; i++) {
                    int next = (i + 1) % contour.Points.Count;
                    element[i] = CreateEdge(node1, node2, node3, node4, contour.Points[i], contour.Points[next]);
                }

                elements.Add(element);
                partialElements.Add(element);
                gridCell.hv.Add(element);
            } else {
                AddTriangles(elements, node1, node2, node3, node4, partialElements, row, column, gridCell, contour);
            }
        }

        /// <summary>
        /// Creates elements from a polyex using triangulation.
        /// </summary>
        private void AddTriangles(List<KM> elements, MeshNode node1, MeshNode node2, MeshNode node3, MeshNode node4, List<KM> partialElements, int row, int column, GridCell gridCell, Poly2 contour) {
            // Each triangle from Tesselator becomes a three-edge element whose corners are
            // resolved through CreateEdge, so vertices shared by neighbouring triangles map to the
            // same node object. All triangles of one part share the cell's column, row and
            // GridCell.
            foreach (Triangle2 triangle in Tesselator.Tesselate(contour)) {
                WM edge1 = CreateEdge(node1, node2, node3, node4, triangle.p1, triangle.p2);
                WM edge2 = CreateEdge(node1, node2, node3, node4, triangle.p2, triangle.p3);
                WM edge3 = CreateEdge(node1, node2, node3, node4, triangle.p3, triangle.p1);
                KM element = new KM(this, edge1, edge2, edge3);
                element.hn = false;
                element.L(column, row);
                elements.Add(element);
                partialElements.Add(element);
                gridCell.hv.Add(element);
            }
        }

        /// <summary>
        /// Marks the nodes of an edge lying on the contour.
        /// </summary>
        private void MarkEdgeNodes(Poly2Ex polygon, WM edge) {
            // iy of both nodes is cleared first but iz is not, so an iz flag set earlier survives.
            // A node on a ring vertex within 1e-8 gets iz true and iy set to the polygon. iy here
            // holds the Poly2Ex, whereas the snapping passes in CreateGridElements store a Line2
            // in it.
            edge.hc.iy = edge.hd.iy = null;
            foreach (Poly2 ring in polygon.Contours) {
                if (ring.IsPointOfPoly(edge.hc.L(), 1e-8)) {
                    edge.hc.iz = true;
                    edge.hc.iy = polygon;
                }

                if (ring.IsPointOfPoly(edge.hd.L(), 1e-8)) {
                    edge.hd.iz = true;
                    edge.hd.iy = polygon;
                }
            }

            // A node that already sits on a contour vertex keeps the reference set above and is
            // not tested against the segments.
            if (!edge.hc.iz) {
                if (IsOnContour(edge.hc.L(), polygon)) {
                    edge.hc.iy = polygon;
                }
            }

            if (!edge.hd.iz) {
                if (IsOnContour(edge.hd.L(), polygon)) {
                    edge.hd.iy = polygon;
                }
            }
        }

        /// <summary>
        /// Marks the nodes of an edge lying on any contour.
        /// </summary>
        private void MarkEdgeNodes(WM edge) {
            // Each inner call clears iy before testing, so the iy left on a node reflects only the
            // last polygon in Contours, while iz flags set by earlier polygons remain.
            foreach (Poly2Ex contour in Contours) {
                MarkEdgeNodes(contour, edge);
            }
        }

        /// <summary>
        /// Fills in the references to adjacent areas (for edges).
        /// </summary>
        private static void AssignAdjacentEdges(int columns, int rows, MeshNode[,] grid, List<KM> elements, List<KM> excluded) {
            // One neighbour list is allocated and reused for every element, and AssignElementEdges
            // clears it at the start of each call. excluded may be null.
            List<KM> neighbours = new List<KM>();
            foreach (KM element in elements) {
                AssignElementEdges(columns, rows, grid, neighbours, element, excluded);
            }
        }

        /// <summary>
        /// Updates the contour reference of a node.
        /// </summary>
        private void UpdateNodeContour(MeshNode node, double tolerance) {
            // Both flags are reset first, then polygons are checked in Contours order. A vertex
            // hit within tolerance sets iz and iy and returns; otherwise a segment hit on that
            // polygon sets only iy and returns. The first polygon touched therefore wins, and a
            // node touching none ends with iy null and iz false.
            node.iy = null;
            node.iz = false;
            Vector2 position = node.L();
            foreach (Poly2Ex contour in Contours) {
                foreach (Poly2 ring in contour.Contours) {
                    if (ring.IsPointOfPoly(node.L(), tolerance)) {
                        node.iz = true;
                        node.iy = contour;
                        return;
                    }
                }

                if (IsOnContour(position, contour)) {
                    node.iy = contour;
                    return;
                }
            }
        }

        /// <summary>
        /// Fills in the references to adjacent areas (for elements).
        /// </summary>
        private static void LinkGridCells(int bottom, int right, int top, int left, int columns, int rows, MeshNode[,] grid) {
            // Only nodes whose ix holds a GridCell with a non-null L take part. Each side is
            // linked both ways through hf to the opposite side of the neighbouring cell, and a
            // side already linked is skipped. column+1 and row+1 can reach the last node column or
            // row, whose ix is never set and so yields no cell.
            for (int row = 0; row < rows; row++) {
                for (int column = 0; column < columns; column++) {
                    GridCell cell = grid[column, row].ix as GridCell;
                    if (cell == null) {
                        continue;
                    }

                    if (cell.L == null) {
                        continue;
                    }

                    // Each direction has its own try block with an empty catch. A failure in one
                    // direction, such as an L without an entry at that index, is swallowed, and
                    // the remaining directions are still tried.
                    try {
                        if (row > 0 && cell.L[bottom].hf == null) {
                            GridCell belowCell = grid[column, row - 1].ix as GridCell;
                            if (belowCell != null) {
                                if (belowCell.L != null) {
                                    cell.L[bottom].hf = belowCell.L[top];
                                    belowCell.L[top].hf = cell.L[bottom];
                                }
                            }
                        }
                    } catch {
                    }

                    try {
                        if (column < columns && cell.L[bottom].hf == null) {
                            GridCell rightCell = grid[column + 1, row].ix as GridCell;
                            if (rightCell != null && rightCell.L != null) {
                                cell.L[right].hf = rightCell.L[left];
                                rightCell.L[left].hf = cell.L[right];
                            }
                        }
                    } catch {
                    }

                    try {
                        if (row < rows && cell.L[top].hf == null) {
                            GridCell aboveCell = grid[column, row + 1].ix as GridCell;
                            if (aboveCell != null) {
                                if (aboveCell.L != null) {
                                    cell.L[top].hf = aboveCell.L[bottom];
                                    aboveCell.L[bottom].hf = cell.L[top];
                                }
                            }
                        }
                    } catch {
                    }

                    try {
                        if (column > 0 && cell.L[left].hf == null) {
                            GridCell leftCell = grid[column - 1, row].ix as GridCell;
                            if (leftCell != null) {
                                if (leftCell.L != null) {
                                    cell.L[left].hf = leftCell.L[right];
                                    leftCell.L[right].hf = cell.L[left];
                                }
                            }
                        }
                    } catch {
                    }
                }
            }
        }

        /// <summary>
        /// edge reference for the element edges.
        /// </summary>
        private static void AssignElementEdges(int columns, int rows, MeshNode[,] grid, List<KM> neighbours, KM element, List<KM> excluded) {
            // The grid is indexed with hr as the column and hq as the row. Elements from the four
            // side-adjacent cells, minus any excluded ones, are the first candidates for each edge
            // that has no hf yet.
            neighbours.Clear();
            if (element.hq > 0) {
                GridCell belowCell = grid[element.hr, element.hq - 1].ix as GridCell;
                if (belowCell != null) {
                    neighbours.AddRange(belowCell.hv);
                }
            }

            if (element.hr < columns) {
                GridCell rightCell = grid[element.hr + 1, element.hq].ix as GridCell;
                if (rightCell != null) {
                    neighbours.AddRange(rightCell.hv);
                }
            }

            if (element.hq < rows) {
                GridCell aboveCell = grid[element.hr, element.hq + 1].ix as GridCell;
                if (aboveCell != null) {
                    neighbours.AddRange(aboveCell.hv);
                }
            }

            if (element.hr > 0) {
                GridCell leftCell = grid[element.hr - 1, element.hq].ix as GridCell;
                if (leftCell != null) {
                    neighbours.AddRange(leftCell.hv);
                }
            }

            if (excluded != null) {
                foreach (KM excludedElement in excluded) {
                    bool removed = neighbours.Remove(excludedElement);
                }
            }

            foreach (WM edge in element.hm) {
                if (edge.hf == null) {
                    RegisterEdge(neighbours, edge);
                }
            }

            // When the element's own cell holds more than one element, its unlinked edges are next
            // matched against its siblings, where clip parts and triangles of one cell meet.
            // Excluded elements are removed from the cell's hv list itself, not only from the
            // candidates, so that removal persists.
            GridCell ownCell = grid[element.hr, element.hq].ix as GridCell;
            if (ownCell != null) {
                if (ownCell.hv.Count > 1) {
                    neighbours.Clear();
                    if (excluded != null) {
                        foreach (KM excludedElement in excluded) {
                            bool removed = ownCell.hv.Remove(excludedElement);
                        }
                    }

                    foreach (KM other in ownCell.hv) {
                        if (!element.Equals(other)) {
                            neighbours.Add(other);
                        }
                    }

                    foreach (WM edge in element.hm) {
                        if (edge.hf == null) {
                            RegisterEdge(neighbours, edge);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Register edge references (edges).
        /// </summary>
        public static void RegisterEdge(List<KM> elements, WM edge) {
            // The first edge of any listed element that edge.L accepts is linked to edge through
            // hf on both sides, and the search ends there. If nothing matches, hf stays as it was.
            foreach (KM element in elements) {
                foreach (WM other in element.hm) {
                    if (edge.L(other)) {
                        edge.hf = other;
                        other.hf = edge;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Collects the profile points of the section cells inside the contour.
        /// </summary>
        public void CreateProfilePoints() {
            // ProfilePoints is replaced by a new list first, so a hole region ends with an empty
            // list rather than earlier points. Row and column planes come from Section, which must
            // be set.
            ProfilePoints = new List<ProfilePoint>();
            if (SuperElement.IsHole) {
                return;
            }

            SectionGrid section = Section;
            Plane[] rowPlanes = section.F('Y', section.P, section.V);
            Plane[] columnPlanes = section.F('X', section.F, section.U);
            Vector2 center = new Vector2();
            foreach (Poly2Ex contour in Contours) {
                List<Poly2> outerRings = new List<Poly2>();
                List<Poly2> holes = new List<Poly2>();
                // Rings of each polygon are split by ContourIsHole. A cell center counts only if
                // it lies inside some outer ring and in none of this polygon's holes.
                for (int i = 0; i < contour.ContourCount; i++) {
                    if (contour.ContourIsHole(i)) {
                        holes.Add(contour.Contours[i]);
                    } else {
                        outerRings.Add(contour.Contours[i]);
                    }
                }

                // Cell centers lie midway between adjacent planes: planes at 0, 0.2 and 0.5 give
                // centers 0.1 and 0.35. Profile indices are offset by section.jw for columns and
                // section.jx for rows. A center inside several polygons adds one point for each of
                // them.
                for (int row = 0; row < rowPlanes.Length - 1; row++) {
                    double rowHeight = rowPlanes[row + 1].D - rowPlanes[row].D;
                    center.y = rowPlanes[row].D + 0.5 * rowHeight;
                    for (int column = 0; column < columnPlanes.Length - 1; column++) {
                        double columnWidth = columnPlanes[column + 1].D - columnPlanes[column].D;
                        center.x = columnPlanes[column].D + 0.5 * columnWidth;
                        bool inside = false;
                        foreach (Poly2 ring in outerRings) {
                            if (ring.IsPointInside(center)) {
                                inside = true;
                                foreach (Poly2 hole in holes) {
                                    if (hole.IsPointInside(center)) {
                                        inside = false;
                                        break;
                                    }
                                }
                            }

                            if (inside) {
                                break;
                            }
                        }

                        if (inside) {
                            ProfilePoints.Add(new ProfilePoint(section.jw + column, section.jx + row));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the Node.
        /// </summary>
        private MeshNode CreateGridNode(Plane[] xPlanes, Plane[] yPlanes, int column, int row) {
            // Node coordinates are the D values of the x plane at column and the y plane at row.
            return new MeshNode(xPlanes[column].D, yPlanes[row].D);
        }

        /// <summary>
        /// Creates an edgelist.
        /// </summary>
        private void CreateSectionElements(Poly2Ex polygon, Plane[] xPlanes, Plane[] yPlanes, List<KM> elements) {
            // Here node positions come from the plane D values, so cells may differ in size. Nodes
            // is not cleared, so GetNode can reuse nodes made for earlier polygons.
            List<KM> cellElements = new List<KM>();
            int columns = xPlanes.Length - 1;
            int rows = yPlanes.Length - 1;
            gridNodes = new MeshNode[columns + 1, rows + 1];
            nodeCounters = new int[columns + 1, rows + 1];
            for (int row = 0; row <= rows; row++) {
                for (int column = 0; column <= columns; column++) {
                    gridNodes[column, row] = CreateGridNode(xPlanes, yPlanes, column, row);
                    nodeCounters[column, row] = 0;
                }
            }

            // The cell polygon starts as a 0.02 square at the origin. cellSize and cellArea are
            // recomputed for every cell from ati of its lower-left and upper-right nodes, so the
            // whole-cell test compares against that cell's own area.
            Vector2 cellSize = new Vector2(0.02, 0.02);
            double originX = 0;
            double originY = 0;
            Poly2 cell = new Poly2();
            bool added = cell.AddPoint(new Vector2(originX, originY));
            cell.AddPoint(new Vector2(originX + cellSize.x, originY));
            cell.AddPoint(new Vector2(originX + cellSize.x, originY + cellSize.y));
            cell.AddPoint(new Vector2(originX, originY + cellSize.y));
            Poly2Ex cellPolygon = new Poly2Ex(cell);
            double cellArea = cellSize.x * cellSize.y;
            List<KM> partialElements = new List<KM>();
            for (int row = 0; row < rows; row++) {
                for (int column = 0; column < columns; column++) {
                    MeshNode node1 = gridNodes[column, row];
                    MeshNode node2 = gridNodes[column + 1, row];
                    MeshNode node3 = gridNodes[column + 1, row + 1];
                    MeshNode node4 = gridNodes[column, row + 1];
                    cellSize = MeshNode.ati(node1, node3);
                    cellArea = cellSize.x * cellSize.y;
                    node1.atf(cell.Points[0]);
                    node2.atf(cell.Points[1]);
                    node3.atf(cell.Points[2]);
                    node4.atf(cell.Points[3]);
                    List<Poly2Ex> clipped = Poly2Ex.ClipPoly2Ex(Poly2Clipper.OperationType.INTERSECTION, cellPolygon, polygon);
                    // Cells with a null or empty clip are skipped. From here on, the sorting into
                    // whole and partial cells matches CreateGridElements, but nodes are not
                    // snapped to the contour and short edges are not collapsed.
                    if (clipped == null || clipped.Count <= 0) {
                        continue;
                    }

                    double clippedArea = Math.Abs(clipped[0].Area);
                    if (Math.Abs(cellArea - clippedArea) < 1e-9) {
                        WM bottom = new WM(node1, node2, cellSize.x);
                        WM right = new WM(node2, node3, cellSize.y);
                        WM top = new WM(node3, node4, cellSize.x);
                        WM left = new WM(node4, node1, cellSize.y);
                        KM element = new KM(this, bottom, right, top, left);
                        element.hn = true;
                        element.L(column, row, false);
                        cellElements.Add(element);
                        gridNodes[column, row].ix = new GridCell(element);
                        continue;
                    }

                    GridCell gridCell = new GridCell();
                    foreach (Poly2Ex part in clipped) {
                        Poly2 partContour = part.Contours[0];
                        AddElement(cellElements, node1, node2, node3, node4, partialElements, row, column, gridCell, partContour);
                    }

                    gridNodes[column, row].ix = gridCell;
                }
            }

            LinkGridCells(0, 1, 2, 3, columns, rows, gridNodes);
            AssignAdjacentEdges(columns, rows, gridNodes, partialElements, null);
            foreach (KM element in cellElements) {
                foreach (WM edge in element.hm) {
                    if (edge.hf == null) {
                        MarkEdgeNodes(polygon, edge);
                    }
                }
            }

            // MinElementSize is set to 0.0005 after the section mesh is built. This is an
            // assignment rather than a cap, and the value stays for later calls.
            MinElementSize = 0.0005;

            foreach (KM element in cellElements) {
                foreach (WM edge in element.hm) {
                    if (edge.hf == null) {
                        MarkEdgeNodes(polygon, edge);
                        Edges.Add(edge);
                    }
                }
            }

            elements.AddRange(cellElements);
        }

        /// <summary>
        /// Creates an edgelist.
        /// </summary>
        public void CreateSectionEdges(List<KM> elements) {
            // Elements is replaced by an empty list before meshing, while the new elements are
            // appended to the caller's list. Hole super elements get nothing.
            Elements = new List<KM>();
            if (SuperElement.IsHole) {
                return;
            }

            SectionGrid section = Section;
            // These are the same planes as in CreateProfilePoints: rows come from the 'Y' planes
            // and columns from the 'X' planes, and they are passed as xPlanes and yPlanes.
            Plane[] rowPlanes = section.F('Y', section.P, section.V);
            Plane[] columnPlanes = section.F('X', section.F, section.U);
            foreach (Poly2Ex contour in Contours) {
                CreateSectionElements(contour, columnPlanes, rowPlanes, elements);
            }
        }

        /// <summary>
        /// Assigns the neighbour edges of the partial and enforced elements.
        /// </summary>
        public void AssignNeighbourhoods() {
            // Only elements with hn false or ho true take part, which includes every element built
            // from a clip part. Any exception is logged with its stack trace and swallowed,
            // leaving the links set before it in place.
            try {
                List<KM> openElements = new List<KM>();
                foreach (KM element in Elements) {
                    if (!element.hn || element.ho) {
                        openElements.Add(element);
                    }
                }

                AssignNeighbours(openElements);
            } catch (Exception e) {
                Logging.Log(this, e.StackTrace, LoggingType.Report);
            }
        }

        /// <summary>
        /// Assigns the neighbourhoods (edges).
        /// </summary>
        private static void AssignNeighbours(List<KM> elements) {
            // Every edge without hf is compared with each edge of every other element using L with
            // tolerance 1e-7. The search does not stop at a match, so when several edges qualify,
            // the last one found becomes the partner. The cost grows with the square of the
            // element count.
            foreach (KM element in elements) {
                foreach (WM edge in element.hm) {
                    if (edge.hf == null) {
                        foreach (KM other in elements) {
                            if (element.Equals(other)) {
                                continue;
                            }

                            foreach (WM otherEdge in other.hm) {
                                if (edge.L(otherEdge, 1e-7)) {
                                    edge.hf = otherEdge;
                                    otherEdge.hf = edge;
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Prepares the nodes of the contour for smoothing and sorts their edges by angle.
        /// </summary>
        public void PrepareNodes() {
            // Fixed regions return at once. Otherwise Nodes is rebuilt from the start nodes of all
            // element edges: each start node not yet in the list is replaced by the first node
            // GetMatchingNode finds at its place, so coincident start nodes become one shared
            // object.
            if (IsFixElement) {
                return;
            }

            Nodes.Clear();
            foreach (KM element in Elements) {
                foreach (WM edge in element.hm) {
                    if (!Nodes.Contains(edge.hc)) {
                        edge.hc = GetMatchingNode(edge.hc);
                    }
                }
            }

            // Contour references are recomputed for every node with a 1e-5 tolerance, replacing
            // any flags set during meshing.
            foreach (MeshNode node in Nodes) {
                UpdateNodeContour(node, 1e-5);
            }

            // For each element, each edge's start node receives the edge through L, and hs is
            // refreshed from asq once all of the element's edges are aligned.
            foreach (KM element in Elements) {
                for (int i = 0; i < element.hm.Length; i++) {
                    int next = (i + 1) % element.hm.Length;
                    WM edge = element.hm[i];
                    // Each edge end is set to the start node of the next edge, so consecutive
                    // edges of an element share node objects after the renumbering above.
                    edge.hd = element.hm[next].hc;
                    edge.hc.L(edge);
                }

                element.hs = element.asq();
            }

            // Only nodes with at least three entries in L and neither iy nor iz set get their
            // edges sorted. Angles come from the indexer 2 and 1 differences between hd and hc and
            // are moved into the range 0 to 2π. A difference of -1 in indexer 2 and 0 in indexer 1
            // gives atan2 of -π/2, stored as 3π/2.
            foreach (MeshNode node in Nodes) {
                if (node.L.Count < 3) {
                    continue;
                }

                if (node.iy != null || node.iz) {
                    continue;
                }

                double angle = 0;
                double[] angles = new double[node.L.Count];
                int index = 0;
                foreach (WM edge in node.L) {
                    angle = Math.Atan2(edge.hd[2] - edge.hc[2], edge.hd[1] - edge.hc[1]);
                    if (angle < 0) {
                        angle += 2 * Math.PI;
                    }

                    angles[index] = angle;
                    index++;
                }

                SortEdgesByAngle(node, angles);
            }
        }

        /// <summary>
        /// Sorts the edge list.
        /// </summary>
        private static void SortEdgesByAngle(MeshNode node, double[] angles) {
            // A Shell sort with gaps count/2, count/4 and so on down to 1 swaps L entries and
            // angles together, so the two stay aligned and end in ascending angle order. Five
            // edges use gaps 2 then 1, and fewer than two edges leave the list unchanged.
            int count = node.L.Count;
            for (int gap = count / 2; gap > 0; gap /= 2) {
                for (int i = gap; i < count; i++) {
                    for (int j = i - gap; j >= 0 && angles[j] > angles[j + gap]; j -= gap) {
                        int k = j + gap;
                        WM edge = node.L[j];
                        node.L[j] = node.L[k];
                        node.L[k] = edge;
                        double angle = angles[j];
                        angles[j] = angles[k];
                        angles[k] = angle;
                    }
                }
            }
        }

        /// <summary>
        /// Applies 2D-Laplace smoothing to the contour nodes.
        /// </summary>
        private double SmoothNodes() {
            // Only nodes with at least three edges and neither iy nor iz set are moved. Fixed
            // regions report a shift of 0.
            if (IsFixElement) {
                return 0;
            }

            double totalShift = 0;
            try {
                foreach (MeshNode node in Nodes) {
                    if (node.L.Count < 3) {
                        continue;
                    }

                    if (node.iy != null || node.iz) {
                        continue;
                    }

                    List<KM> adjacentElements = new List<KM>();
                    foreach (WM edge in node.L) {
                        if (!adjacentElements.Contains(edge.he)) {
                            adjacentElements.Add(edge.he);
                        }
                    }

                    Vector2 position = node.L();
                    Poly2 neighbourhood = new Poly2();
                    // The neighbourhood polygon joins the far ends of the node's edges in their
                    // sorted order. For an edge whose he element has a positive asr and that
                    // IsNearContour accepts, the far point is pushed out to 1.5 times the edge
                    // vector from hc: from (0,0) to (1,0), the point becomes (1.5,0).
                    foreach (WM edge in node.L) {
                        if (edge.he.asr() > 0 && IsNearContour(edge)) {
                            double dx = edge.hd.F - edge.hc.F;
                            double dy = edge.hd.U - edge.hc.U;
                            Vector2 extended = new Vector2(edge.hc.F + 1.5 * dx, edge.hc.U + 1.5 * dy);
                            int added = neighbourhood.Points.Add(extended);
                        } else {
                            neighbourhood.Points.Add(edge.hd.L());
                        }
                    }

                    Vector2 centroid = neighbourhood.GetCentroid();
                    double shift = position.GetDistanceTo(centroid);
                    // Moves of 0.0001 or less are not applied but still count in the total. A
                    // larger move is applied only when the centroid lies inside the neighbourhood;
                    // otherwise the node is skipped and its shift is left out of the total. After
                    // a move, F is called on each adjacent element.
                    if (shift > 0.0001) {
                        if (!neighbourhood.IsPointInside(centroid)) {
                            continue;
                        }

                        node[1] = centroid.x;
                        node[2] = centroid.y;
                        foreach (KM element in adjacentElements) {
                            element.F();
                        }
                    }

                    totalShift += shift;
                }

                return totalShift;
            } catch (Exception e) {
                Logging.Log(this, e.StackTrace, LoggingType.Report);
                return 0.0;
            }
        }

        /// <summary>
        /// Returns true of a conical function should be applied.
        /// </summary>
        private static bool IsNearContour(WM edge) {
            // True when either end node of the edge, or any end node of any edge of its he
            // element, has iy or iz set. An inner edge therefore qualifies as soon as its element
            // touches a contour anywhere.
            if (edge.hd.iy != null || edge.hd.iz) {
                return true;
            }

            if (edge.hc.iy != null || edge.hc.iz) {
                return true;
            }

            foreach (WM other in edge.he.hm) {
                if (other.hc.iy != null || other.hc.iz) {
                    return true;
                }

                if (other.hd.iy != null || other.hd.iz) {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns the residuals for the adaptive 2D-Laplace method.
        /// </summary>
        public double Smooth(int iterations, double tolerance) {
            // Runs up to the given number of passes and returns the last total shift. It stops
            // early when the shift falls below tolerance, or changes by less than 1e-5 times LR.iv
            // from the previous pass. The 1e99 start keeps the first pass from stopping on that
            // second test. With tolerance 0.25 and shifts of 0.5 then 0.2, it stops after two
            // passes and returns 0.2. Zero iterations return 0.
            if (IsFixElement) {
                return 0;
            }

            double residual = 0;
            double previous = 1e+99;
            for (int i = 0; i < iterations; i++) {
                residual = SmoothNodes();
                if (residual < tolerance) {
                    break;
                }

                if (Math.Abs(previous - residual) < 1e-5 * LR.iv) {
                    break;
                }

                previous = residual;
            }

            return residual;
        }

        /// <summary>
        /// Local class to describe edge rules.
        /// </summary>
        internal class EdgeRule {
            /// <summary>
            /// Holds a pair of edges in First and Second; both start as null.
            /// </summary>
            public WM First;
            public WM Second;
        }
    }
}
