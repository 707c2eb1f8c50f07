/*
 * Builds, splits and measures the convex planar face pieces that KernelSolid holds and
 * KernelBspNode sorts. Add cleans a raw loop and takes its Newell normal. It then hands a convex
 * loop whole to Create, or ear-clips a concave one into triangles that keep the loop's plane.
 * Create sets the plane from the normalized Newell normal, with w averaged over the points, and
 * fills in vertex normals. SplitBy classes each vertex by its signed distance within
 * KernelPlane.Epsilon and files or cuts the polygon; it is the step the BSP tree uses to sort
 * faces. Flip and Clone turn or copy a polygon, and VolumeTerm and Area feed the solid's sums.
 */
namespace Torvolio.CyOpenSolid
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// A planar, convex face piece of a kernel solid, wound counter-clockwise seen from outside,
    /// carrying its surface (material) number.
    /// </summary>
    internal sealed class KernelPolygon
    {
        /// <summary>
        /// Bit flags: OR-ing the classes of all vertices gives Front | Back = Spanning for a
        /// polygon with vertices on both sides, and 0 when every vertex lies within Epsilon of the
        /// plane.
        /// </summary>
        private const int Coplanar = 0;
        private const int Front = 1;
        private const int Back = 2;
        private const int Spanning = 3;

        /// <summary>
        /// Vertices are in winding order; Plane holds the unit normal and w with n·p = w, and the
        /// pieces SplitBy cuts carry a copy of the source polygon's plane.
        /// </summary>
        public List<KernelVertex> Vertices;
        public KernelPlane Plane;
        public int SurfaceNb;

        /// <summary>
        /// Stores the given list and plane objects as they are; only Create, Clone and SplitBy call
        /// it.
        /// </summary>
        private KernelPolygon(List<KernelVertex> vertices, KernelPlane plane, int surfaceNb)
        {
            this.Vertices = vertices;
            this.Plane = plane;
            this.SurfaceNb = surfaceNb;
        }

        /// <summary>
        /// The plane goes through its copy constructor, so flipping or moving the clone leaves this
        /// polygon's plane alone; the booleans depend on this because KernelBspNode.Invert flips
        /// the polygons it holds in place.
        /// </summary>
        public KernelPolygon Clone()
        {
            List<KernelVertex> vertices = new List<KernelVertex>(this.Vertices.Count);
            foreach (KernelVertex vertex in this.Vertices)
            {
                vertices.Add(new KernelVertex(vertex));
            }
            return new KernelPolygon(vertices, new KernelPlane(this.Plane), this.SurfaceNb);
        }

        /// <summary>
        /// Reversing the order turns the winding to match the negated plane; the plane still holds
        /// the same points, but its front and back sides swap, and each vertex's own Flip is called
        /// as well.
        /// </summary>
        public void Flip()
        {
            this.Vertices.Reverse();
            foreach (KernelVertex vertex in this.Vertices)
            {
                vertex.Flip();
            }
            this.Plane.Flip();
        }

        /// <summary>
        /// Newell normal of the loop (not normalized); its length is twice the enclosed area.
        /// </summary>
        private static void NewellNormal(List<KernelVertex> points, out double nx, out double ny, out double nz)
        {
            // For the unit square (0,0,0), (1,0,0), (1,1,0), (0,1,0), only the edge (1,1) → (0,1)
            // adds to nz, 1 × 2, giving (0, 0, 2): twice the area, pointing the way about which
            // the loop turns counterclockwise.
            nx = ny = nz = 0.0;
            int count = points.Count;
            for (int i = 0; i < count; i++)
            {
                KernelVertex a = points[i];
                KernelVertex b = points[(i + 1) % count];
                nx += (a.y - b.y) * (a.z + b.z);
                ny += (a.z - b.z) * (a.x + b.x);
                nz += (a.x - b.x) * (a.y + b.y);
            }
        }

        /// <summary>
        /// Makes a polygon of the points, or null when they enclose no area.
        /// </summary>
        private static KernelPolygon Create(List<KernelVertex> points, int surfaceNb, bool keepNormals)
        {
            // Fewer than three points cannot enclose any area.
            if (points.Count < 3)
            {
                return null;
            }
            double nx, ny, nz;
            NewellNormal(points, out nx, out ny, out nz);
            double length = Math.Sqrt(nx * nx + ny * ny + nz * nz);
            // The unnormalized length is twice the area, so this rejects loops under 5e-11 in
            // area, such as points that all lie on one line.
            if (length < 1E-10)
            {
                return null;
            }
            nx /= length;
            ny /= length;
            nz /= length;
            // w is the mean of n·p over all points, so a loop slightly off-plane gets a plane
            // through its average rather than through one vertex.
            double w = 0.0;
            foreach (KernelVertex point in points)
            {
                w += nx * point.x + ny * point.y + nz * point.z;
                // With keepNormals false every vertex takes the face normal; with true only
                // vertices whose normal is still the zero vector do. The points list itself
                // becomes Vertices.
                if (!keepNormals || (point.nx == 0.0 && point.ny == 0.0 && point.nz == 0.0))
                {
                    point.nx = nx;
                    point.ny = ny;
                    point.nz = nz;
                }
            }
            return new KernelPolygon(points, new KernelPlane(nx, ny, nz, w / points.Count), surfaceNb);
        }

        /// <summary>
        /// Adds the loop to the list: repeated and collinear points are dropped; a convex loop
        /// becomes one polygon, a concave one is cut into triangles (ear clipping).
        /// </summary>
        public static void Add(List<KernelPolygon> target, List<KernelVertex> loop, int surfaceNb, bool keepNormals)
        {
            // Consecutive points within Epsilon collapse to the first of them: A, A', B with A'
            // 1e-07 from A gives A, B.
            List<KernelVertex> points = new List<KernelVertex>(loop.Count);
            foreach (KernelVertex vertex in loop)
            {
                if (points.Count == 0 || !points[points.Count - 1].SamePosition(vertex, KernelPlane.Epsilon))
                {
                    points.Add(vertex);
                }
            }
            // When the loop is closed by repeating its first point at the end, the repeat is
            // removed, since the winding already joins the last point to the first.
            while (points.Count > 1 && points[0].SamePosition(points[points.Count - 1], KernelPlane.Epsilon))
            {
                points.RemoveAt(points.Count - 1);
            }
            if (points.Count < 3)
            {
                return;
            }
            // The normal is taken before collinear points go and serves as the reference for the
            // convexity and ear tests; a near-zero length means the loop has no area and nothing
            // is added.
            double nx, ny, nz;
            NewellNormal(points, out nx, out ny, out nz);
            double length = Math.Sqrt(nx * nx + ny * ny + nz * nz);
            if (length < 1E-10)
            {
                return;
            }
            nx /= length;
            ny /= length;
            nz /= length;
            RemoveCollinear(points);
            if (points.Count < 3)
            {
                return;
            }
            // A convex loop, with straight corners allowed, becomes a single polygon; if Create
            // still returns null, nothing is added.
            if (IsConvex(points, nx, ny, nz))
            {
                KernelPolygon polygon = Create(points, surfaceNb, keepNormals);
                if (polygon != null)
                {
                    target.Add(polygon);
                }
                return;
            }
            // Each ear triangle goes through Create on its own vertices, so it gets its own w and
            // vertex normals before its normal is replaced.
            foreach (List<KernelVertex> triangle in EarClip(points, nx, ny, nz))
            {
                KernelPolygon polygon = Create(triangle, surfaceNb, keepNormals);
                if (polygon != null)
                {
                    // Triangles keep the plane of the whole loop so that coplanar pieces stay exactly coplanar.
                    polygon.Plane = new KernelPlane(nx, ny, nz, polygon.Plane.w);
                    target.Add(polygon);
                }
            }
        }

        /// <summary>
        /// Component along n of (b − a) × (c − b): positive when the path turns left at b about n,
        /// e.g. a = (0,0,0), b = (1,0,0), c = (1,1,0) with n = (0,0,1) gives 1.
        /// </summary>
        private static double Cross(KernelVertex a, KernelVertex b, KernelVertex c, double nx, double ny, double nz)
        {
            double ux = b.x - a.x, uy = b.y - a.y, uz = b.z - a.z;
            double vx = c.x - b.x, vy = c.y - b.y, vz = c.z - b.z;
            return (uy * vz - uz * vy) * nx + (uz * vx - ux * vz) * ny + (ux * vy - uy * vx) * nz;
        }

        private static void RemoveCollinear(List<KernelVertex> points)
        {
            bool removed = true;
            // Full passes repeat until one removes nothing, because removing a corner can make its
            // neighbour straight; i-- rechecks the point that moved into slot i. The tolerance
            // scales with the edge lengths, and the dot-product test keeps a corner where the
            // outline doubles back.
            while (removed && points.Count >= 3)
            {
                removed = false;
                for (int i = 0; i < points.Count && points.Count >= 3; i++)
                {
                    KernelVertex a = points[(i + points.Count - 1) % points.Count];
                    KernelVertex b = points[i];
                    KernelVertex c = points[(i + 1) % points.Count];
                    double ux = b.x - a.x, uy = b.y - a.y, uz = b.z - a.z;
                    double vx = c.x - b.x, vy = c.y - b.y, vz = c.z - b.z;
                    double cx = uy * vz - uz * vy, cy = uz * vx - ux * vz, cz = ux * vy - uy * vx;
                    double cross = Math.Sqrt(cx * cx + cy * cy + cz * cz);
                    double lu = Math.Sqrt(ux * ux + uy * uy + uz * uz);
                    double lv = Math.Sqrt(vx * vx + vy * vy + vz * vz);
                    // A corner whose edges run on in the same direction adds nothing to the outline.
                    if (cross <= 1E-9 * Math.Max(1.0, lu * lv) && (ux * vx + uy * vy + uz * vz) > 0.0)
                    {
                        points.RemoveAt(i);
                        removed = true;
                        i--;
                    }
                }
            }
        }

        /// <summary>
        /// A corner that turns right about the normal by more than 1e-12 makes the loop concave;
        /// straight corners pass.
        /// </summary>
        private static bool IsConvex(List<KernelVertex> points, double nx, double ny, double nz)
        {
            int count = points.Count;
            for (int i = 0; i < count; i++)
            {
                if (Cross(points[i], points[(i + 1) % count], points[(i + 2) % count], nx, ny, nz) < -1E-12)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Uses &gt;= 0, so a point on an edge or corner of the triangle counts as inside and
        /// blocks the ear.
        /// </summary>
        private static bool InTriangle(KernelVertex p, KernelVertex a, KernelVertex b, KernelVertex c, double nx, double ny, double nz)
        {
            return Cross(a, b, p, nx, ny, nz) >= 0.0 && Cross(b, c, p, nx, ny, nz) >= 0.0 && Cross(c, a, p, nx, ny, nz) >= 0.0;
        }

        private static List<List<KernelVertex>> EarClip(List<KernelVertex> points, double nx, double ny, double nz)
        {
            List<List<KernelVertex>> triangles = new List<List<KernelVertex>>();
            List<KernelVertex> rest = new List<KernelVertex>(points);
            // Each pass clips at most one ear, so the guard of n² + 10 passes bounds the loop even
            // if no ear can be found.
            int guard = rest.Count * rest.Count + 10;
            while (rest.Count > 3 && guard-- > 0)
            {
                bool clipped = false;
                for (int i = 0; i < rest.Count; i++)
                {
                    KernelVertex a = rest[(i + rest.Count - 1) % rest.Count];
                    KernelVertex b = rest[i];
                    KernelVertex c = rest[(i + 1) % rest.Count];
                    // Reflex and straight corners cannot be ears.
                    if (Cross(a, b, c, nx, ny, nz) <= 1E-12)
                    {
                        continue;
                    }
                    bool ear = true;
                    foreach (KernelVertex p in rest)
                    {
                        // Points of the triangle itself, by reference or by exactly the same
                        // position, are skipped, so a loop that visits one position twice does not
                        // block its own ear.
                        if (p != a && p != b && p != c && !p.SamePosition(a, 0.0) && !p.SamePosition(b, 0.0) && !p.SamePosition(c, 0.0) && InTriangle(p, a, b, c, nx, ny, nz))
                        {
                            ear = false;
                            break;
                        }
                    }
                    if (ear)
                    {
                        triangles.Add(new List<KernelVertex> { new KernelVertex(a), new KernelVertex(b), new KernelVertex(c) });
                        rest.RemoveAt(i);
                        clipped = true;
                        break;
                    }
                }
                // When a full pass finds no ear, what remains is left to the fan below.
                if (!clipped)
                {
                    break;
                }
            }
            if (rest.Count >= 3)
            {
                // What is left (a triangle, or a degenerate rest) is closed as a fan.
                for (int i = 1; i < rest.Count - 1; i++)
                {
                    triangles.Add(new List<KernelVertex> { new KernelVertex(rest[0]), new KernelVertex(rest[i]), new KernelVertex(rest[i + 1]) });
                }
            }
            return triangles;
        }

        /// <summary>
        /// Twice the signed volume of the cone from the origin over this polygon, times 3 (sum of
        /// the fan's triple products); the sum over a closed solid is six times its volume.
        /// </summary>
        public double VolumeTerm()
        {
            // The fan from vertex 0 sums a · (b × c) over its triangles, each six times the signed
            // volume of the tetrahedron with the origin: the triangle (1,0,0), (0,1,0), (0,0,1)
            // gives 1, a tetrahedron of volume 1/6.
            double sum = 0.0;
            KernelVertex a = this.Vertices[0];
            for (int i = 1; i < this.Vertices.Count - 1; i++)
            {
                KernelVertex b = this.Vertices[i];
                KernelVertex c = this.Vertices[i + 1];
                sum += a.x * (b.y * c.z - b.z * c.y) + a.y * (b.z * c.x - b.x * c.z) + a.z * (b.x * c.y - b.y * c.x);
            }
            return sum;
        }

        /// <summary>
        /// Half the length of the Newell normal: the unit square gives 0.5 × 2 = 1.
        /// </summary>
        public double Area()
        {
            double nx, ny, nz;
            NewellNormal(this.Vertices, out nx, out ny, out nz);
            return 0.5 * Math.Sqrt(nx * nx + ny * ny + nz * nz);
        }

        /// <summary>
        /// Sorts this polygon by the plane: into the coplanar lists when it lies in it (by the
        /// direction of its normal), else into front or back, cut in two when it spans the plane.
        /// </summary>
        public void SplitBy(KernelPlane plane, List<KernelPolygon> coplanarFront, List<KernelPolygon> coplanarBack, List<KernelPolygon> front, List<KernelPolygon> back)
        {
            int polygonType = 0;
            int count = this.Vertices.Count;
            int[] types = new int[count];
            double[] distances = new double[count];
            for (int i = 0; i < count; i++)
            {
                // Each vertex is classed by its signed distance: beyond ±Epsilon it is Front or
                // Back, within it Coplanar.
                double t = plane.Distance(this.Vertices[i]);
                distances[i] = t;
                int type = (t < -KernelPlane.Epsilon) ? Back : ((t > KernelPlane.Epsilon) ? Front : Coplanar);
                polygonType |= type;
                types[i] = type;
            }
            switch (polygonType)
            {
                case Coplanar:
                    // A polygon lying in the plane is filed by whether its normal points the same
                    // way. KernelBspNode.Build passes the node's own list for both, while
                    // ClipPolygons sends same-facing pieces to the front side and opposite ones to
                    // the back.
                    if (plane.nx * this.Plane.nx + plane.ny * this.Plane.ny + plane.nz * this.Plane.nz > 0.0)
                    {
                        coplanarFront.Add(this);
                    }
                    else
                    {
                        coplanarBack.Add(this);
                    }
                    break;
                case Front:
                    front.Add(this);
                    break;
                case Back:
                    back.Add(this);
                    break;
                default:
                    List<KernelVertex> f = new List<KernelVertex>();
                    List<KernelVertex> b = new List<KernelVertex>();
                    // A vertex on or in front of the plane goes to f, and one on or behind it goes
                    // to b, so a coplanar vertex belongs to both pieces; between them, an edge
                    // whose ends lie on opposite sides adds its crossing point to both.
                    for (int i = 0; i < count; i++)
                    {
                        int j = (i + 1) % count;
                        int ti = types[i], tj = types[j];
                        KernelVertex vi = this.Vertices[i], vj = this.Vertices[j];
                        if (ti != Back)
                        {
                            f.Add(ti != Front ? new KernelVertex(vi) : vi);
                        }
                        if (ti != Front)
                        {
                            b.Add(ti != Back ? new KernelVertex(vi) : new KernelVertex(vi));
                        }
                        if ((ti | tj) == Spanning)
                        {
                            // t is where the signed distance reaches zero along vi → vj: distances
                            // 2 and −1 give t = 2 / 3.
                            double t = distances[i] / (distances[i] - distances[j]);
                            KernelVertex v = vi.Interpolate(vj, t);
                            f.Add(v);
                            b.Add(new KernelVertex(v));
                        }
                    }
                    // A piece with fewer than three points is left out; both pieces copy this
                    // polygon's plane and surface number.
                    if (f.Count >= 3)
                    {
                        front.Add(new KernelPolygon(f, new KernelPlane(this.Plane), this.SurfaceNb));
                    }
                    if (b.Count >= 3)
                    {
                        back.Add(new KernelPolygon(b, new KernelPlane(this.Plane), this.SurfaceNb));
                    }
                    break;
            }
        }
    }
}
