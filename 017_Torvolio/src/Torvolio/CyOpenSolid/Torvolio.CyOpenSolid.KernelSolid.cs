/*
 * Holds one solid as a list of convex planar polygons and builds, combines, moves and measures it.
 * Primitives feed loops through AddLoop into KernelPolygon.Add, and most of them then call Orient,
 * which flips every face when the signed volume comes out negative. The booleans build two
 * KernelBspNode trees from cloned polygons, clip each tree against the other with Invert steps,
 * and read the result back with AllPolygons. Split intersects and subtracts a large box standing
 * on the cutting plane. Optimize and Faces regroup pieces that share a plane and surface number:
 * Optimize joins pairs, and Faces traces each group's outline and holes.
 */
namespace Torvolio.CyOpenSolid
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// The solid of the kernel: a closed set of planar convex polygons, each facing out of the
    /// solid, in kernel units. Primitives, booleans and measures work on it.
    /// </summary>
    internal sealed class KernelSolid
    {
        /// <summary>
        /// The booleans, Split and Optimize assign a new list here instead of editing this one, so
        /// a reference to the old list taken earlier does not see the result.
        /// </summary>
        public List<KernelPolygon> Polygons = new List<KernelPolygon>();

        /// <summary>
        /// Surface number set for the whole solid; faces made later keep their own numbers.
        /// </summary>
        public int SurfaceNb;

        /// <summary>
        /// Clones every polygon and copies the SurfaceNb field, so changes to the copy's faces do
        /// not reach this solid's planes.
        /// </summary>
        public KernelSolid Copy()
        {
            KernelSolid copy = new KernelSolid();
            copy.SurfaceNb = this.SurfaceNb;
            foreach (KernelPolygon polygon in this.Polygons)
            {
                copy.Polygons.Add(polygon.Clone());
            }
            return copy;
        }

        public void Clear()
        {
            this.Polygons.Clear();
        }

        public bool IsEmpty
        {
            get { return this.Polygons.Count == 0; }
        }

        /// <summary>
        /// The booleans build their trees from these clones, because KernelBspNode.Build files the
        /// given polygon objects themselves and Invert flips them in place, which would otherwise
        /// turn the faces of both solids.
        /// </summary>
        private List<KernelPolygon> ClonePolygons()
        {
            List<KernelPolygon> list = new List<KernelPolygon>(this.Polygons.Count);
            foreach (KernelPolygon polygon in this.Polygons)
            {
                list.Add(polygon.Clone());
            }
            return list;
        }

        public void AddLoop(List<KernelVertex> loop, int surfaceNb)
        {
            // keepNormals is false, so every vertex of the new faces takes its face normal; for a
            // convex loop, the given vertex objects themselves become the polygon's vertices.
            KernelPolygon.Add(this.Polygons, loop, surfaceNb, false);
        }

        public void AddLoop(int surfaceNb, params double[] coordinates)
        {
            List<KernelVertex> loop = new List<KernelVertex>();
            // Coordinates are read in triples, and a trailing one or two values are ignored: seven
            // values give two points.
            for (int i = 0; i + 2 < coordinates.Length; i += 3)
            {
                loop.Add(new KernelVertex(coordinates[i], coordinates[i + 1], coordinates[i + 2]));
            }
            this.AddLoop(loop, surfaceNb);
        }

        /// <summary>
        /// Turns every face around when the faces enclose a negative volume, so that all of them
        /// face outward.
        /// </summary>
        public void Orient()
        {
            // Relies on the faces closing up: a unit cube with every face wound inward sums to −1
            // and gets flipped.
            if (this.SignedVolume() < 0.0)
            {
                this.Revert();
            }
        }

        /// <summary>
        /// Flips each polygon in place, which reverses its winding and negates its plane.
        /// </summary>
        public void Revert()
        {
            foreach (KernelPolygon polygon in this.Polygons)
            {
                polygon.Flip();
            }
        }

        public double SignedVolume()
        {
            // Each term is six times the signed volume of the cone from the origin, so for a
            // closed solid the sum over 6 is its volume wherever the origin lies: a unit cube
            // gives 1, and inward-facing faces give a negative value.
            double sum = 0.0;
            foreach (KernelPolygon polygon in this.Polygons)
            {
                sum += polygon.VolumeTerm();
            }
            return sum / 6.0;
        }

        public double Area()
        {
            double sum = 0.0;
            foreach (KernelPolygon polygon in this.Polygons)
            {
                sum += polygon.Area();
            }
            return sum;
        }

        public bool GetBounds(out double minX, out double minY, out double minZ, out double maxX, out double maxY, out double maxZ)
        {
            // Starting from MaxValue and MinValue lets the first vertex set both bounds; a solid
            // without vertices returns false with every bound 0.
            minX = minY = minZ = double.MaxValue;
            maxX = maxY = maxZ = double.MinValue;
            bool any = false;
            foreach (KernelPolygon polygon in this.Polygons)
            {
                foreach (KernelVertex vertex in polygon.Vertices)
                {
                    any = true;
                    minX = Math.Min(minX, vertex.x);
                    minY = Math.Min(minY, vertex.y);
                    minZ = Math.Min(minZ, vertex.z);
                    maxX = Math.Max(maxX, vertex.x);
                    maxY = Math.Max(maxY, vertex.y);
                    maxZ = Math.Max(maxZ, vertex.z);
                }
            }
            if (!any)
            {
                minX = minY = minZ = maxX = maxY = maxZ = 0.0;
            }
            return any;
        }

        /// <summary>
        /// A solid is sound when it has faces, all coordinates are finite and the faces close up:
        /// their area vectors add up to nothing and they enclose a positive volume.
        /// </summary>
        public bool IntegrityTest()
        {
            // A closed solid needs at least four faces, as a tetrahedron has.
            if (this.Polygons.Count < 4)
            {
                return false;
            }
            double sx = 0.0, sy = 0.0, sz = 0.0, area = 0.0;
            foreach (KernelPolygon polygon in this.Polygons)
            {
                foreach (KernelVertex vertex in polygon.Vertices)
                {
                    // Adding the three coordinates lets one check catch a NaN or infinite value in
                    // any of them.
                    if (double.IsNaN(vertex.x + vertex.y + vertex.z) || double.IsInfinity(vertex.x + vertex.y + vertex.z))
                    {
                        return false;
                    }
                }
                // For a closed surface, the face normals weighted by area add up to zero. The sum
                // may stray by at most 1e-06 times the total area, or by 1e-06 when the area is
                // below 1, so a missing or doubled face fails here.
                double a = polygon.Area();
                sx += polygon.Plane.nx * a;
                sy += polygon.Plane.ny * a;
                sz += polygon.Plane.nz * a;
                area += a;
            }
            if (Math.Sqrt(sx * sx + sy * sy + sz * sz) > 1E-06 * Math.Max(1.0, area))
            {
                return false;
            }
            // The closure test also passes for inward-facing faces; the sign of the volume checks
            // the orientation.
            return this.SignedVolume() > 0.0;
        }

        public void SetSurfaceNb(int surfaceNb)
        {
            // The field keeps the number for when the solid has no faces.
            this.SurfaceNb = surfaceNb;
            foreach (KernelPolygon polygon in this.Polygons)
            {
                polygon.SurfaceNb = surfaceNb;
            }
        }

        public int GetSurfaceNb()
        {
            // Reads the first face, so after a boolean on solids with different numbers the answer
            // depends on face order; the field answers only for an empty solid.
            return this.Polygons.Count > 0 ? this.Polygons[0].SurfaceNb : this.SurfaceNb;
        }

        #region Booleans

        public void Union(KernelSolid other)
        {
            // A union with an empty solid changes nothing, and an empty solid takes clones of the
            // other's faces.
            if (other.IsEmpty)
            {
                return;
            }
            if (this.IsEmpty)
            {
                this.Polygons = other.ClonePolygons();
                return;
            }
            // Both trees are built from clones, so neither solid's own polygons get flipped or
            // split.
            KernelBspNode a = new KernelBspNode(this.ClonePolygons());
            KernelBspNode b = new KernelBspNode(other.ClonePolygons());
            // Removes from a every part that lies inside b.
            a.ClipTo(b);
            // Removes from b every part that lies inside the clipped a.
            b.ClipTo(a);
            // Inverting b, clipping and inverting back removes b's faces that lie on a face of a
            // facing the same way. After the flip they face opposite, SplitBy files them as
            // coplanar back, and ClipPolygons drops them inside a, so a shared face is kept once,
            // from a.
            b.Invert();
            b.ClipTo(a);
            b.Invert();
            // Files b's remaining pieces into a's tree, splitting them by its planes; a then holds
            // the whole result.
            a.Build(b.AllPolygons());
            this.Polygons = a.AllPolygons();
        }

        public void Difference(KernelSolid other)
        {
            // Subtracting from an empty solid, or subtracting an empty one, leaves this solid
            // unchanged.
            if (this.IsEmpty || other.IsEmpty)
            {
                return;
            }
            KernelBspNode a = new KernelBspNode(this.ClonePolygons());
            KernelBspNode b = new KernelBspNode(other.ClonePolygons());
            // Computed as the complement of (complement A) union B: the Union steps run on an
            // inverted a, and a is inverted back at the end.
            a.Invert();
            a.ClipTo(b);
            b.ClipTo(a);
            b.Invert();
            b.ClipTo(a);
            b.Invert();
            a.Build(b.AllPolygons());
            a.Invert();
            this.Polygons = a.AllPolygons();
            // Joins the coplanar pieces the cuts left behind; Union and Intersection do not.
            this.Optimize();
        }

        public void Intersection(KernelSolid other)
        {
            // An empty operand makes the result empty.
            if (this.IsEmpty || other.IsEmpty)
            {
                this.Polygons.Clear();
                return;
            }
            KernelBspNode a = new KernelBspNode(this.ClonePolygons());
            KernelBspNode b = new KernelBspNode(other.ClonePolygons());
            // The complement of (complement A) union (complement B): both trees are inverted,
            // clipped against each other and merged, and then a is inverted back.
            a.Invert();
            b.ClipTo(a);
            b.Invert();
            a.ClipTo(b);
            b.ClipTo(a);
            a.Build(b.AllPolygons());
            a.Invert();
            this.Polygons = a.AllPolygons();
        }

        /// <summary>
        /// Takes the faces of the other solid over as they are, without cutting: for solids that
        /// only touch each other.
        /// </summary>
        public void Merge(KernelSolid other)
        {
            // Nothing is cut, so overlapping volumes keep both sets of faces; the clones keep
            // later changes to this solid off the other.
            this.Polygons.AddRange(other.ClonePolygons());
        }

        /// <summary>
        /// Cuts the solid by the plane n·p + d = 0: the part on the side the normal points to goes
        /// to above, the rest to below; the cut faces get sectionSf. This solid stays as it was.
        /// </summary>
        public void Split(double nx, double ny, double nz, double d, KernelSolid above, KernelSolid below, int sectionSf)
        {
            // The outputs are emptied first, so an empty solid hands back two empty ones.
            above.Polygons.Clear();
            below.Polygons.Clear();
            if (this.IsEmpty)
            {
                return;
            }
            // Normalizes n and d together so the plane stays the same: n = (0, 0, 2), d = −4
            // becomes n = (0, 0, 1), d = −2, the plane z = 2, with above taking z > 2.
            double length = Math.Sqrt(nx * nx + ny * ny + nz * nz);
            if (length < 1E-12)
            {
                throw new ArgumentException("plane normal is zero");
            }
            nx /= length;
            ny /= length;
            nz /= length;
            d /= length;
            double minX, minY, minZ, maxX, maxY, maxZ;
            this.GetBounds(out minX, out minY, out minZ, out maxX, out maxY, out maxZ);
            double cx = 0.5 * (minX + maxX), cy = 0.5 * (minY + maxY), cz = 0.5 * (minZ + maxZ);
            // The box's half-width is 2 × (diagonal + the centre's distance from the plane) + 0.5.
            // That exceeds every vertex's distance from the foot point, and its height exceeds how
            // far the solid reaches along n.
            double size = 4.0 * (Math.Sqrt((maxX - minX) * (maxX - minX) + (maxY - minY) * (maxY - minY) + (maxZ - minZ) * (maxZ - minZ)) + Math.Abs(nx * cx + ny * cy + nz * cz + d)) + 1.0;
            // Foot of the centre on the plane, and two directions in the plane.
            double dist = nx * cx + ny * cy + nz * cz + d;
            double px = cx - dist * nx, py = cy - dist * ny, pz = cz - dist * nz;
            double ax, ay, az;
            // a is a unit direction perpendicular to n: (0, −nz, ny) while |nx| < 0.9, otherwise
            // (nz, 0, −nx). The switch keeps its length away from zero; n = (1, 0, 0) gives (0, 0,
            // −1).
            if (Math.Abs(nx) < 0.9)
            {
                ax = 0.0; ay = -nz; az = ny;
            }
            else
            {
                ax = nz; ay = 0.0; az = -nx;
            }
            double la = Math.Sqrt(ax * ax + ay * ay + az * az);
            ax /= la; ay /= la; az /= la;
            // b = n × a, so a, b and n are mutually perpendicular unit vectors spanning the box.
            double bx = ny * az - nz * ay, by = nz * ax - nx * az, bz = nx * ay - ny * ax;
            // Every face of the box carries sectionSf, so the faces the cut adds to either part
            // take that number.
            KernelSolid halfSpace = HalfSpaceBox(px, py, pz, nx, ny, nz, ax, ay, az, bx, by, bz, size, sectionSf);
            KernelSolid upper = this.Copy();
            // Each part works on its own Copy, so this solid keeps its faces; the intersection
            // keeps the normal's side, and the difference keeps the rest.
            upper.Intersection(halfSpace);
            KernelSolid lower = this.Copy();
            lower.Difference(halfSpace);
            // The outputs take the parts' lists as they are.
            above.Polygons = upper.Polygons;
            below.Polygons = lower.Polygons;
        }

        /// <summary>
        /// A cube of the given size standing on the plane through p with normal n, reaching out to
        /// the normal's side.
        /// </summary>
        private static KernelSolid HalfSpaceBox(double px, double py, double pz, double nx, double ny, double nz, double ax, double ay, double az, double bx, double by, double bz, double size, int surfaceNb)
        {
            // Corner index bits: bit 0 picks +h or −h along a, bit 1 does the same along b, and
            // bit 2 lifts the corner off the plane by size along n, so corners 0 to 3 lie on the
            // plane.
            double h = 0.5 * size;
            double[][] corners = new double[8][];
            for (int i = 0; i < 8; i++)
            {
                double sa = ((i & 1) != 0) ? h : -h;
                double sb = ((i & 2) != 0) ? h : -h;
                double sn = ((i & 4) != 0) ? size : 0.0;
                corners[i] = new double[] { px + sa * ax + sb * bx + sn * nx, py + sa * ay + sb * by + sn * ny, pz + sa * az + sb * bz + sn * nz };
            }
            // Each face lists its four corners in a cycle round its edge; Orient below settles
            // which way they face.
            int[][] faces = new int[][]
            {
                new int[] { 0, 2, 3, 1 }, new int[] { 4, 5, 7, 6 }, new int[] { 0, 1, 5, 4 },
                new int[] { 2, 6, 7, 3 }, new int[] { 0, 4, 6, 2 }, new int[] { 1, 3, 7, 5 }
            };
            KernelSolid box = new KernelSolid();
            foreach (int[] face in faces)
            {
                List<KernelVertex> loop = new List<KernelVertex>();
                foreach (int index in face)
                {
                    loop.Add(new KernelVertex(corners[index][0], corners[index][1], corners[index][2]));
                }
                box.AddLoop(loop, surfaceNb);
            }
            box.Orient();
            return box;
        }

        #endregion

        #region Primitives

        /// <summary>
        /// Box from the origin to the diagonal point.
        /// </summary>
        public void Box(double dx, double dy, double dz, int topSf, int bottomSf, int lateralSf)
        {
            // Min and max let a negative extent grow the other way: dx = −2 gives x from −2 to 0.
            // A zero extent makes the side faces degenerate, and Add drops them.
            double x0 = Math.Min(0.0, dx), x1 = Math.Max(0.0, dx);
            double y0 = Math.Min(0.0, dy), y1 = Math.Max(0.0, dy);
            double z0 = Math.Min(0.0, dz), z1 = Math.Max(0.0, dz);
            this.Polygons.Clear();
            // Each loop is wound counterclockwise seen from outside, so no Orient call follows:
            // the bottom runs x0y0 → x0y1 → x1y1 → x1y0, which faces −z.
            this.AddLoop(bottomSf, x0, y0, z0, x0, y1, z0, x1, y1, z0, x1, y0, z0);
            this.AddLoop(topSf, x0, y0, z1, x1, y0, z1, x1, y1, z1, x0, y1, z1);
            this.AddLoop(lateralSf, x0, y0, z0, x1, y0, z0, x1, y0, z1, x0, y0, z1);
            this.AddLoop(lateralSf, x1, y0, z0, x1, y1, z0, x1, y1, z1, x1, y0, z1);
            this.AddLoop(lateralSf, x1, y1, z0, x0, y1, z0, x0, y1, z1, x1, y1, z1);
            this.AddLoop(lateralSf, x0, y1, z0, x0, y0, z0, x0, y0, z1, x0, y1, z1);
        }

        /// <summary>
        /// Sphere about the origin, made of horizontal rings.
        /// </summary>
        public void Sphere(double radius, int verticalSegments, int horizontalSegments, int surfaceNb)
        {
            // At least three slices round the axis and two stacks from pole to pole.
            int slices = Math.Max(3, verticalSegments);
            int stacks = Math.Max(2, horizontalSegments);
            this.Polygons.Clear();
            for (int i = 0; i < slices; i++)
            {
                for (int j = 0; j < stacks; j++)
                {
                    List<KernelVertex> loop = new List<KernelVertex>();
                    // Each cell is a quad between two meridians and two rings; at the poles two of
                    // its points meet and Add merges them, leaving a triangle.
                    loop.Add(SpherePoint(radius, (double)i / slices, (double)j / stacks));
                    loop.Add(SpherePoint(radius, (double)(i + 1) / slices, (double)j / stacks));
                    loop.Add(SpherePoint(radius, (double)(i + 1) / slices, (double)(j + 1) / stacks));
                    loop.Add(SpherePoint(radius, (double)i / slices, (double)(j + 1) / stacks));
                    this.AddLoop(loop, surfaceNb);
                }
            }
            this.Orient();
        }

        private static KernelVertex SpherePoint(double radius, double theta, double phi)
        {
            // theta is a fraction of a full turn round z, and phi is a fraction of the half turn
            // from z = −radius (phi 0) to z = +radius (phi 1).
            theta *= 2.0 * Math.PI;
            phi *= Math.PI;
            return new KernelVertex(radius * Math.Cos(theta) * Math.Sin(phi), radius * Math.Sin(theta) * Math.Sin(phi), -radius * Math.Cos(phi));
        }

        /// <summary>
        /// Cylinder or truncated cone about the z axis, from z = 0 (bottom radius) up to the height.
        /// A radius of zero gives a point instead of a cap.
        /// </summary>
        public void Frustrum(double bottomRadius, double topRadius, double height, int segments, int topSf, int bottomSf, int lateralSf)
        {
            int n = Math.Max(3, segments);
            this.Polygons.Clear();
            List<KernelVertex> bottom = new List<KernelVertex>();
            List<KernelVertex> top = new List<KernelVertex>();
            for (int i = 0; i < n; i++)
            {
                double a = 2.0 * Math.PI * i / n;
                bottom.Add(new KernelVertex(bottomRadius * Math.Cos(a), bottomRadius * Math.Sin(a), 0.0));
                top.Add(new KernelVertex(topRadius * Math.Cos(a), topRadius * Math.Sin(a), height));
            }
            for (int i = 0; i < n; i++)
            {
                int j = (i + 1) % n;
                // Side quads are built from new vertex objects, so the rings' own vertices remain
                // for the caps; a zero radius at one end makes two of a quad's points meet, and
                // Add leaves a triangle.
                this.AddLoop(new List<KernelVertex> { new KernelVertex(bottom[i]), new KernelVertex(bottom[j]), new KernelVertex(top[j]), new KernelVertex(top[i]) }, lateralSf);
            }
            // The bottom ring is reversed so its cap faces down; the top ring is reversed twice,
            // keeping its counterclockwise order about +z, so its cap faces up. A ring of radius
            // zero has all its points at one position, and Add drops it.
            top.Reverse();
            bottom.Reverse();
            this.AddLoop(bottom, bottomSf);
            top.Reverse();
            this.AddLoop(top, topSf);
            this.Orient();
        }

        /// <summary>
        /// Torus about the x axis: the tube of radius radius2 runs round a circle of radius radius1
        /// in the yz plane.
        /// </summary>
        public void Torus(double radius1, double radius2, int segmentsRadius1, int segmentsRadius2, int surfaceNb)
        {
            int n1 = Math.Max(3, segmentsRadius1);
            int n2 = Math.Max(3, segmentsRadius2);
            this.Polygons.Clear();
            for (int i = 0; i < n1; i++)
            {
                for (int j = 0; j < n2; j++)
                {
                    List<KernelVertex> loop = new List<KernelVertex>();
                    // Each quad spans one step round the main circle and one step round the tube.
                    loop.Add(TorusPoint(radius1, radius2, i, j, n1, n2));
                    loop.Add(TorusPoint(radius1, radius2, i + 1, j, n1, n2));
                    loop.Add(TorusPoint(radius1, radius2, i + 1, j + 1, n1, n2));
                    loop.Add(TorusPoint(radius1, radius2, i, j + 1, n1, n2));
                    this.AddLoop(loop, surfaceNb);
                }
            }
            this.Orient();
        }

        private static KernelVertex TorusPoint(double radius1, double radius2, int i, int j, int n1, int n2)
        {
            // a turns round the x axis and b round the tube; at b = 0 the point lies radius1 +
            // radius2 from the axis, and at b = π it lies radius1 − radius2 from it.
            double a = 2.0 * Math.PI * i / n1;
            double b = 2.0 * Math.PI * j / n2;
            double r = radius1 + radius2 * Math.Cos(b);
            return new KernelVertex(radius2 * Math.Sin(b), r * Math.Cos(a), r * Math.Sin(a));
        }

        /// <summary>
        /// Prism of the base loop moved along the sweep vector.
        /// </summary>
        public void Sweep(List<KernelVertex> basePolygon, double vx, double vy, double vz, int topSf, int bottomSf, int lateralSf)
        {
            this.Polygons.Clear();
            int n = basePolygon.Count;
            if (n < 3)
            {
                return;
            }
            List<KernelVertex> bottom = new List<KernelVertex>();
            List<KernelVertex> top = new List<KernelVertex>();
            foreach (KernelVertex vertex in basePolygon)
            {
                bottom.Add(new KernelVertex(vertex.x, vertex.y, vertex.z));
                top.Add(new KernelVertex(vertex.x + vx, vertex.y + vy, vertex.z + vz));
            }
            // The first try builds the sides from bottom to top with the bottom reversed. A base
            // counterclockwise about the sweep vector, such as a square in the xy plane swept by
            // (0, 0, 1), gives outward faces and a positive volume.
            for (int i = 0; i < n; i++)
            {
                int j = (i + 1) % n;
                this.AddLoop(new List<KernelVertex> { new KernelVertex(bottom[i]), new KernelVertex(bottom[j]), new KernelVertex(top[j]), new KernelVertex(top[i]) }, lateralSf);
            }
            List<KernelVertex> reversedBottom = new List<KernelVertex>(bottom);
            reversedBottom.Reverse();
            this.AddLoop(reversedBottom, bottomSf);
            this.AddLoop(top, topSf);
            // With the base wound against the sweep direction every face came out inward.
            if (this.SignedVolume() < 0.0)
            {
                this.Polygons.Clear();
                // Rebuilds with every winding turned: sides from top to bottom, the bottom in its
                // own order and the top reversed.
                for (int i = 0; i < n; i++)
                {
                    int j = (i + 1) % n;
                    this.AddLoop(new List<KernelVertex> { new KernelVertex(top[i]), new KernelVertex(top[j]), new KernelVertex(bottom[j]), new KernelVertex(bottom[i]) }, lateralSf);
                }
                this.AddLoop(bottom, bottomSf);
                top.Reverse();
                this.AddLoop(top, topSf);
            }
        }

        /// <summary>
        /// Body of revolution: the profile (in the xy plane, y as radius) turned about the x axis
        /// in the given number of steps.
        /// </summary>
        public void Rotational(List<KernelVertex> profile, int nFaces, int surfaceNb)
        {
            int n = Math.Max(3, nFaces);
            int m = profile.Count;
            this.Polygons.Clear();
            // A profile of fewer than two points leaves the solid empty.
            if (m < 2)
            {
                return;
            }
            for (int k = 0; k < n; k++)
            {
                double a0 = 2.0 * Math.PI * k / n;
                double a1 = 2.0 * Math.PI * (k + 1) / n;
                // The profile is closed, with its last point joining back to the first, and each
                // edge sweeps one quad per step. A point on the axis (y = 0, z = 0) makes its quad
                // collapse to a triangle.
                for (int i = 0; i < m; i++)
                {
                    KernelVertex p = profile[i];
                    KernelVertex q = profile[(i + 1) % m];
                    List<KernelVertex> loop = new List<KernelVertex>
                    {
                        Revolve(p, a0), Revolve(q, a0), Revolve(q, a1), Revolve(p, a1)
                    };
                    this.AddLoop(loop, surfaceNb);
                }
            }
            this.Orient();
        }

        private static KernelVertex Revolve(KernelVertex p, double angle)
        {
            // Rotates the point's (y, z) by the angle about the x axis; a profile point with z = 0
            // maps to (x, y cos a, y sin a).
            double r = p.y;
            return new KernelVertex(p.x, r * Math.Cos(angle) - p.z * Math.Sin(angle), r * Math.Sin(angle) + p.z * Math.Cos(angle));
        }

        #endregion

        #region Transformations

        public void Translate(double dx, double dy, double dz)
        {
            foreach (KernelPolygon polygon in this.Polygons)
            {
                foreach (KernelVertex vertex in polygon.Vertices)
                {
                    vertex.x += dx;
                    vertex.y += dy;
                    vertex.z += dz;
                }
                // Moving the points by d moves the plane by n·d: z = 1 (n = (0, 0, 1), w = 1)
                // shifted by dz = 2 gives w = 3. The normals keep their direction.
                polygon.Plane.w += polygon.Plane.nx * dx + polygon.Plane.ny * dy + polygon.Plane.nz * dz;
            }
        }

        /// <summary>
        /// Maps every point by p' = L p + t (L given row by row) and every normal by the inverse
        /// transposed L times its determinant. A mirroring L keeps the loops' order, so the image of a solid
        /// faces inward: the callers turn mirrored solids back themselves (NcBaseSolid.FixSolutionNormal).
        /// </summary>
        public void Transform(double[,] l, double tx, double ty, double tz)
        {
            // Determinant of L, expanded along its first row.
            double det = l[0, 0] * (l[1, 1] * l[2, 2] - l[1, 2] * l[2, 1]) - l[0, 1] * (l[1, 0] * l[2, 2] - l[1, 2] * l[2, 0]) + l[0, 2] * (l[1, 0] * l[2, 1] - l[1, 1] * l[2, 0]);
            if (Math.Abs(det) < 1E-300)
            {
                throw new ArgumentException("singular transformation");
            }
            // Cofactor matrix = inverse transposed times det.
            double[,] c = new double[3, 3];
            // Applying c to a normal keeps it perpendicular to the mapped plane, as (L⁻¹)ᵀ does.
            // The det factor only scales it, and the scale is normalized away while the sign of
            // det carries through.
            c[0, 0] = l[1, 1] * l[2, 2] - l[1, 2] * l[2, 1];
            c[0, 1] = l[1, 2] * l[2, 0] - l[1, 0] * l[2, 2];
            c[0, 2] = l[1, 0] * l[2, 1] - l[1, 1] * l[2, 0];
            c[1, 0] = l[0, 2] * l[2, 1] - l[0, 1] * l[2, 2];
            c[1, 1] = l[0, 0] * l[2, 2] - l[0, 2] * l[2, 0];
            c[1, 2] = l[0, 1] * l[2, 0] - l[0, 0] * l[2, 1];
            c[2, 0] = l[0, 1] * l[1, 2] - l[0, 2] * l[1, 1];
            c[2, 1] = l[0, 2] * l[1, 0] - l[0, 0] * l[1, 2];
            c[2, 2] = l[0, 0] * l[1, 1] - l[0, 1] * l[1, 0];
            double sign = 1.0;
            foreach (KernelPolygon polygon in this.Polygons)
            {
                foreach (KernelVertex vertex in polygon.Vertices)
                {
                    double x = vertex.x, y = vertex.y, z = vertex.z;
                    vertex.x = l[0, 0] * x + l[0, 1] * y + l[0, 2] * z + tx;
                    vertex.y = l[1, 0] * x + l[1, 1] * y + l[1, 2] * z + ty;
                    vertex.z = l[2, 0] * x + l[2, 1] * y + l[2, 2] * z + tz;
                    // The ref arguments write the new normals straight into the vertex and plane
                    // fields.
                    TransformNormal(c, sign, ref vertex.nx, ref vertex.ny, ref vertex.nz);
                }
                TransformNormal(c, sign, ref polygon.Plane.nx, ref polygon.Plane.ny, ref polygon.Plane.nz);
                KernelVertex first = polygon.Vertices[0];
                // w is recomputed through the first mapped vertex rather than mapped itself: a
                // uniform scale by 2 turns plane z = 1 into z = 2, and the normal becomes (0, 0,
                // 4), normalized back to (0, 0, 1).
                polygon.Plane.w = polygon.Plane.nx * first.x + polygon.Plane.ny * first.y + polygon.Plane.nz * first.z;
            }
        }

        private static void TransformNormal(double[,] c, double sign, ref double nx, ref double ny, ref double nz)
        {
            double x = nx, y = ny, z = nz;
            double rx = sign * (c[0, 0] * x + c[0, 1] * y + c[0, 2] * z);
            double ry = sign * (c[1, 0] * x + c[1, 1] * y + c[1, 2] * z);
            double rz = sign * (c[2, 0] * x + c[2, 1] * y + c[2, 2] * z);
            // A zero-length result leaves the normal as it was.
            double length = Math.Sqrt(rx * rx + ry * ry + rz * rz);
            if (length > double.Epsilon)
            {
                nx = rx / length;
                ny = ry / length;
                nz = rz / length;
            }
        }

        #endregion

        /// <summary>
        /// Joins neighbouring pieces of one face (same plane, same surface number, sharing an edge)
        /// as long as the joined piece stays convex, and drops pieces without area.
        /// </summary>
        public void Optimize()
        {
            // Pieces with an area of 1e-12 or less are dropped first.
            List<KernelPolygon> result = new List<KernelPolygon>();
            foreach (KernelPolygon polygon in this.Polygons)
            {
                if (polygon.Area() > 1E-12)
                {
                    result.Add(polygon);
                }
            }
            bool joined = true;
            // After each join both loops stop and the scan starts over, since indices have shifted
            // and the joined piece may join others; it ends after a full scan with no join.
            while (joined)
            {
                joined = false;
                for (int i = 0; i < result.Count && !joined; i++)
                {
                    for (int j = i + 1; j < result.Count && !joined; j++)
                    {
                        KernelPolygon a = result[i];
                        KernelPolygon b = result[j];
                        // Pieces join only with the same surface number and a plane equal within
                        // 1e-09 per normal component and within Epsilon in w.
                        if (a.SurfaceNb != b.SurfaceNb || !a.Plane.SameAs(b.Plane, 1E-09, KernelPlane.Epsilon))
                        {
                            continue;
                        }
                        List<KernelVertex> loop = JoinLoops(a.Vertices, b.Vertices);
                        if (loop == null)
                        {
                            continue;
                        }
                        List<KernelPolygon> pieces = new List<KernelPolygon>();
                        // Add removes the straight corners a join leaves and gives a single piece
                        // only for a convex outline. Unit squares at x 0..1 and 1..2 join into a
                        // six-point loop whose two corners at x = 1 are straight, leaving the 2 ×
                        // 1 rectangle; a concave result comes back as several triangles and is not
                        // used.
                        KernelPolygon.Add(pieces, loop, a.SurfaceNb, true);
                        if (pieces.Count == 1)
                        {
                            // The joined piece keeps a's plane object rather than the one Create
                            // computed, so later SameAs tests compare against the same values.
                            pieces[0].Plane = a.Plane;
                            result[i] = pieces[0];
                            result.RemoveAt(j);
                            joined = true;
                        }
                    }
                }
            }
            this.Polygons = result;
        }

        /// <summary>
        /// The faces of the solid as they are handed back: the pieces of one face (same plane, same surface number)
        /// joined into the face's one outline and the outlines of its holes, as a face that a cut or a concave outline
        /// left in pieces is one face of the solid; pieces that make no single outline (apart) stay as they are. Each
        /// face is a piece of it (its plane and surface number) and its loops, the outline first.
        /// </summary>
        public List<KeyValuePair<KernelPolygon, List<List<KernelVertex>>>> Faces()
        {
            List<KeyValuePair<KernelPolygon, List<List<KernelVertex>>>> faces = new List<KeyValuePair<KernelPolygon, List<List<KernelVertex>>>>();
            // taken marks pieces already placed in an earlier group; each group collects the later
            // pieces with a matching surface number and a plane within tolerance of its first
            // piece's.
            bool[] taken = new bool[this.Polygons.Count];
            for (int i = 0; i < this.Polygons.Count; i++)
            {
                if (taken[i])
                {
                    continue;
                }
                KernelPolygon first = this.Polygons[i];
                List<KernelPolygon> pieces = new List<KernelPolygon>() { first };
                for (int j = i + 1; j < this.Polygons.Count; j++)
                {
                    if (!taken[j] && this.Polygons[j].SurfaceNb == first.SurfaceNb && this.Polygons[j].Plane.SameAs(first.Plane, 1E-09, KernelPlane.Epsilon))
                    {
                        pieces.Add(this.Polygons[j]);
                        taken[j] = true;
                    }
                }
                // A single piece needs no tracing. A group whose pieces make no single outline
                // (null) is handed back piece by piece, each with its own Vertices list as its one
                // loop.
                List<List<KernelVertex>> outline = pieces.Count > 1 ? Outline(pieces) : null;
                if (outline != null)
                {
                    faces.Add(new KeyValuePair<KernelPolygon, List<List<KernelVertex>>>(first, outline));
                    continue;
                }
                foreach (KernelPolygon piece in pieces)
                {
                    faces.Add(new KeyValuePair<KernelPolygon, List<List<KernelVertex>>>(piece, new List<List<KernelVertex>> { piece.Vertices }));
                }
            }
            return faces;
        }

        /// <summary>
        /// The one outline of pieces of a face and the outlines of its holes: their edges, cut where a corner of another
        /// piece lies on them, without the edges two pieces share (run both ways); the outline turns as the pieces do,
        /// a hole the other way. Null when these do not make closed loops with one outline.
        /// </summary>
        private static List<List<KernelVertex>> Outline(List<KernelPolygon> pieces)
        {
            // Every corner of every piece is a candidate split point for every edge.
            List<KernelVertex> corners = new List<KernelVertex>();
            foreach (KernelPolygon piece in pieces)
            {
                corners.AddRange(piece.Vertices);
            }
            List<KernelVertex[]> edges = new List<KernelVertex[]>();
            foreach (KernelPolygon piece in pieces)
            {
                for (int k = 0; k < piece.Vertices.Count; k++)
                {
                    KernelVertex a = piece.Vertices[k];
                    KernelVertex b = piece.Vertices[(k + 1) % piece.Vertices.Count];
                    double dx = b.x - a.x, dy = b.y - a.y, dz = b.z - a.z;
                    double length2 = dx * dx + dy * dy + dz * dz;
                    // Corners lying strictly inside an edge, within Epsilon of it, are sorted by
                    // their position t along it and cut it into sub-edges. An edge (0,0,0) →
                    // (2,0,0) with another piece's corner at (1,0,0), t = 0.5, becomes (0,0,0) →
                    // (1,0,0) and (1,0,0) → (2,0,0), so it can meet that piece's shorter edges end
                    // to end.
                    SortedList<double, KernelVertex> on = new SortedList<double, KernelVertex>();
                    foreach (KernelVertex c in corners)
                    {
                        double t = ((c.x - a.x) * dx + (c.y - a.y) * dy + (c.z - a.z) * dz) / length2;
                        KernelVertex foot = new KernelVertex(a.x + t * dx, a.y + t * dy, a.z + t * dz);
                        if (t > 0.0 && t < 1.0 && foot.SamePosition(c, KernelPlane.Epsilon) && !c.SamePosition(a, KernelPlane.Epsilon)
                            && !c.SamePosition(b, KernelPlane.Epsilon) && !on.Values.Any(v => v.SamePosition(c, KernelPlane.Epsilon)))
                        {
                            on.Add(t, c);
                        }
                    }
                    foreach (KernelVertex c in on.Values)
                    {
                        edges.Add(new KernelVertex[] { a, c });
                        a = c;
                    }
                    edges.Add(new KernelVertex[] { a, b });
                }
            }
            // An edge whose twin runs the opposite way is shared by two pieces and lies inside the
            // face, so both go. The twin is removed first because it lies after i, and i--
            // rechecks the edge that moved into slot i.
            for (int i = 0; i < edges.Count; i++)
            {
                KernelVertex[] edge0 = edges[i];
                int twin = edges.FindIndex(i + 1, e => e[0].SamePosition(edge0[1], KernelPlane.Epsilon) && e[1].SamePosition(edge0[0], KernelPlane.Epsilon));
                if (twin >= 0)
                {
                    edges.RemoveAt(twin);
                    edges.RemoveAt(i);
                    i--;
                }
            }
            // Fewer than three boundary edges cannot close a loop.
            if (edges.Count < 3)
            {
                return null;
            }
            List<List<KernelVertex>> loops = new List<List<KernelVertex>>();
            // The first piece's turn sets which way an outline runs; holes run the other way.
            double turn = Turn(pieces[0].Vertices, pieces[0].Plane);
            int outlines = 0;
            // Each loop is traced by stepping from an edge's end to an edge that starts there,
            // until the start point is reached again.
            while (edges.Count > 0)
            {
                List<KernelVertex> loop = new List<KernelVertex>();
                KernelVertex[] edge = edges[0];
                edges.RemoveAt(0);
                loop.Add(edge[0]);
                while (!edge[1].SamePosition(loop[0], KernelPlane.Epsilon))
                {
                    int next = edges.FindIndex(e => e[0].SamePosition(edge[1], KernelPlane.Epsilon));
                    // A chain that does not return to its start means the boundary edges do not
                    // close up.
                    if (next < 0)
                    {
                        return null;
                    }
                    edge = edges[next];
                    edges.RemoveAt(next);
                    loop.Add(edge[0]);
                }
                // A corner where the loop runs straight on (a corner of a piece on another's edge) is dropped.
                for (int k = loop.Count - 1; k >= 0 && loop.Count > 3; k--)
                {
                    KernelVertex a = loop[(k + loop.Count - 1) % loop.Count], c = loop[k], b = loop[(k + 1) % loop.Count];
                    double dx = b.x - a.x, dy = b.y - a.y, dz = b.z - a.z;
                    double t = ((c.x - a.x) * dx + (c.y - a.y) * dy + (c.z - a.z) * dz) / (dx * dx + dy * dy + dz * dz);
                    if (t > 0.0 && t < 1.0 && c.SamePosition(new KernelVertex(a.x + t * dx, a.y + t * dy, a.z + t * dz), KernelPlane.Epsilon))
                    {
                        loop.RemoveAt(k);
                    }
                }
                // A loop turning the same way as the pieces is an outline and goes first; any
                // other loop is a hole and goes after it.
                if (Turn(loop, pieces[0].Plane) * turn > 0.0)
                {
                    outlines++;
                    loops.Insert(0, loop);
                }
                else
                {
                    loops.Add(loop);
                }
            }
            // Two or more outlines mean the group falls into separate regions, and none means no
            // outline was found; both give null.
            return outlines == 1 ? loops : null;
        }

        /// <summary>
        /// Twice the area of a loop seen along the normal of plane, positive where it turns anticlockwise about it.
        /// </summary>
        private static double Turn(List<KernelVertex> loop, KernelPlane plane)
        {
            // Sums n · (a × b) over the edges: the unit square (0,0,0), (1,0,0), (1,1,0), (0,1,0)
            // with n = (0, 0, 1) gives 0 + 1 + 1 + 0 = 2.
            double sum = 0.0;
            for (int k = 0; k < loop.Count; k++)
            {
                KernelVertex a = loop[k];
                KernelVertex b = loop[(k + 1) % loop.Count];
                sum += plane.nx * (a.y * b.z - a.z * b.y) + plane.ny * (a.z * b.x - a.x * b.z) + plane.nz * (a.x * b.y - a.y * b.x);
            }
            return sum;
        }

        /// <summary>
        /// The outline of two loops that share an edge (a runs p→q where b runs q→p), or null.
        /// </summary>
        private static List<KernelVertex> JoinLoops(List<KernelVertex> a, List<KernelVertex> b)
        {
            // Searches a's edges in order and uses the first reversed match in b: for triangles a
            // = (P, Q, R) and b = (Q, P, S), the edge P → Q matches, and the result is Q, R, P, S.
            for (int i = 0; i < a.Count; i++)
            {
                KernelVertex p = a[i];
                KernelVertex q = a[(i + 1) % a.Count];
                for (int j = 0; j < b.Count; j++)
                {
                    if (b[j].SamePosition(q, KernelPlane.Epsilon) && b[(j + 1) % b.Count].SamePosition(p, KernelPlane.Epsilon))
                    {
                        List<KernelVertex> loop = new List<KernelVertex>();
                        for (int k = 0; k < a.Count; k++)
                        {
                            loop.Add(new KernelVertex(a[(i + 1 + k) % a.Count]));
                        }
                        // loop runs q ... p; b continues from p (at j+1) round to q (at j).
                        for (int k = 2; k < b.Count; k++)
                        {
                            loop.Add(new KernelVertex(b[(j + k) % b.Count]));
                        }
                        return loop;
                    }
                }
            }
            return null;
        }
    }
}
