// Part of the Tao.OpenGl stand-in: the polygon triangulation behind Glu's tesselator. Contours are laid into their
// plane, sorted into outlines and holes by nesting (odd winding rule, as GLU's default), each hole is joined to its
// outline by a bridge edge, and the result is cut into triangles by ear clipping. The triangles turn the same way
// as the outlines.
using System;
using System.Collections.Generic;

namespace Tao.OpenGl
{
    internal static class TessTriangulator
    {
        private const double Eps = 1e-12;

        /// <summary>
        /// Edges that cross one another, within a contour or between contours, are not split in
        /// this stub and no new vertex is made, so no combine callback can result; GLU's tesselator
        /// computes such crossings and asks for each new vertex through its combine callback before
        /// it triangulates.
        /// </summary>
        public static List<Glu.TessVertex> Triangulate(List<List<Glu.TessVertex>> contours)
        {
            List<Glu.TessVertex> result = new List<Glu.TessVertex>();
            // Newell's normal of all contours, and two axes in that plane.
            double nx = 0, ny = 0, nz = 0;
            foreach (List<Glu.TessVertex> c in contours)
                for (int i = 0; i < c.Count; i++)
                {
                    Glu.TessVertex a = c[i], b = c[(i + 1) % c.Count];
                    nx += (a.Y - b.Y) * (a.Z + b.Z);
                    ny += (a.Z - b.Z) * (a.X + b.X);
                    nz += (a.X - b.X) * (a.Y + b.Y);
                }
            double len = Math.Sqrt(nx * nx + ny * ny + nz * nz);
            if (len < Eps) return result;
            nx /= len; ny /= len; nz /= len;
            double ux, uy, uz;
            if (Math.Abs(nx) < 0.9) { ux = 0; uy = nz; uz = -ny; } else { ux = -nz; uy = 0; uz = nx; }
            double ul = Math.Sqrt(ux * ux + uy * uy + uz * uz);
            ux /= ul; uy /= ul; uz /= ul;
            double vx = ny * uz - nz * uy, vy = nz * ux - nx * uz, vz = nx * uy - ny * ux;
            List<List<Glu.TessVertex>> rings = new List<List<Glu.TessVertex>>();
            foreach (List<Glu.TessVertex> c in contours)
            {
                List<Glu.TessVertex> ring = new List<Glu.TessVertex>();
                foreach (Glu.TessVertex p in c)
                {
                    p.U = p.X * ux + p.Y * uy + p.Z * uz;
                    p.V = p.X * vx + p.Y * vy + p.Z * vz;
                    // a point repeating its predecessor adds nothing
                    if (ring.Count == 0 || !Same(ring[ring.Count - 1], p)) ring.Add(p);
                }
                if (ring.Count > 1 && Same(ring[0], ring[ring.Count - 1])) ring.RemoveAt(ring.Count - 1);
                if (ring.Count >= 3 && Math.Abs(Area(ring)) > Eps) rings.Add(ring);
            }

            // Nesting depth: even depth is an outline, odd depth a hole of the smallest outline around it.
            int n = rings.Count;
            int[] depth = new int[n];
            for (int i = 0; i < n; i++)
                for (int j = 0; j < n; j++)
                    if (i != j && Inside(rings[j], rings[i][0]) && Math.Abs(Area(rings[j])) > Math.Abs(Area(rings[i])))
                        depth[i]++;
            for (int i = 0; i < n; i++)
            {
                if (depth[i] % 2 != 0) continue;
                List<Glu.TessVertex> outer = Oriented(rings[i], true);
                List<List<Glu.TessVertex>> holes = new List<List<Glu.TessVertex>>();
                for (int j = 0; j < n; j++)
                {
                    if (depth[j] != depth[i] + 1 || !Inside(rings[i], rings[j][0])) continue;
                    // the hole belongs to this outline when no deeper outline between them holds it
                    bool closer = false;
                    for (int k = 0; k < n && !closer; k++)
                        closer = k != i && depth[k] == depth[i] && depth[k] < depth[j] && Inside(rings[k], rings[j][0]) && Inside(rings[i], rings[k][0]);
                    if (!closer) holes.Add(Oriented(rings[j], false));
                }
                holes.Sort((a, b) => MaxU(b).CompareTo(MaxU(a)));
                foreach (List<Glu.TessVertex> hole in holes) outer = Bridge(outer, hole);
                Clip(outer, result);
            }
            return result;
        }

        private static bool Same(Glu.TessVertex a, Glu.TessVertex b)
        {
            return Math.Abs(a.U - b.U) < Eps && Math.Abs(a.V - b.V) < Eps;
        }

        private static double Area(List<Glu.TessVertex> r)
        {
            double a = 0;
            for (int i = 0; i < r.Count; i++)
            {
                Glu.TessVertex p = r[i], q = r[(i + 1) % r.Count];
                a += p.U * q.V - q.U * p.V;
            }
            return a / 2;
        }

        private static List<Glu.TessVertex> Oriented(List<Glu.TessVertex> r, bool counterClockwise)
        {
            List<Glu.TessVertex> copy = new List<Glu.TessVertex>(r);
            if ((Area(copy) > 0) != counterClockwise) copy.Reverse();
            return copy;
        }

        private static double MaxU(List<Glu.TessVertex> r)
        {
            double m = double.MinValue;
            foreach (Glu.TessVertex p in r) m = Math.Max(m, p.U);
            return m;
        }

        private static bool Inside(List<Glu.TessVertex> r, Glu.TessVertex p)
        {
            bool inside = false;
            for (int i = 0, j = r.Count - 1; i < r.Count; j = i++)
            {
                if ((r[i].V > p.V) != (r[j].V > p.V) &&
                    p.U < (r[j].U - r[i].U) * (p.V - r[i].V) / (r[j].V - r[i].V) + r[i].U)
                    inside = !inside;
            }
            return inside;
        }

        private static double Cross(Glu.TessVertex o, Glu.TessVertex a, Glu.TessVertex b)
        {
            return (a.U - o.U) * (b.V - o.V) - (a.V - o.V) * (b.U - o.U);
        }

        private static bool Crosses(Glu.TessVertex a, Glu.TessVertex b, Glu.TessVertex c, Glu.TessVertex d)
        {
            if (Same(a, c) || Same(a, d) || Same(b, c) || Same(b, d)) return false;
            double d1 = Cross(a, b, c), d2 = Cross(a, b, d), d3 = Cross(c, d, a), d4 = Cross(c, d, b);
            return ((d1 > Eps && d2 < -Eps) || (d1 < -Eps && d2 > Eps)) && ((d3 > Eps && d4 < -Eps) || (d3 < -Eps && d4 > Eps));
        }

        /// <summary>Joins a hole to the outline by an edge from the hole's right-most point to the nearest outline point it sees.</summary>
        private static List<Glu.TessVertex> Bridge(List<Glu.TessVertex> outer, List<Glu.TessVertex> hole)
        {
            int m = 0;
            for (int i = 1; i < hole.Count; i++) if (hole[i].U > hole[m].U) m = i;
            Glu.TessVertex hm = hole[m];
            int best = -1;
            double bestDist = double.MaxValue;
            for (int i = 0; i < outer.Count; i++)
            {
                Glu.TessVertex p = outer[i];
                double dist = (p.U - hm.U) * (p.U - hm.U) + (p.V - hm.V) * (p.V - hm.V);
                if (dist >= bestDist) continue;
                bool blocked = false;
                for (int k = 0; k < outer.Count && !blocked; k++)
                    blocked = Crosses(hm, p, outer[k], outer[(k + 1) % outer.Count]);
                for (int k = 0; k < hole.Count && !blocked; k++)
                    blocked = Crosses(hm, p, hole[k], hole[(k + 1) % hole.Count]);
                if (!blocked) { best = i; bestDist = dist; }
            }
            if (best < 0) best = 0;
            List<Glu.TessVertex> joined = new List<Glu.TessVertex>(outer.Count + hole.Count + 2);
            for (int i = 0; i <= best; i++) joined.Add(outer[i]);
            for (int i = 0; i <= hole.Count; i++) joined.Add(hole[(m + i) % hole.Count]);
            for (int i = best; i < outer.Count; i++) joined.Add(outer[i]);
            return joined;
        }

        private static bool InTriangle(Glu.TessVertex p, Glu.TessVertex a, Glu.TessVertex b, Glu.TessVertex c)
        {
            return Cross(a, b, p) >= -Eps && Cross(b, c, p) >= -Eps && Cross(c, a, p) >= -Eps;
        }

        /// <summary>Ear clipping of a counter-clockwise ring.</summary>
        private static void Clip(List<Glu.TessVertex> ring, List<Glu.TessVertex> result)
        {
            List<Glu.TessVertex> r = new List<Glu.TessVertex>(ring);
            int guard = r.Count * r.Count + 10;
            int i = 0;
            while (r.Count > 3 && guard-- > 0)
            {
                int count = r.Count;
                Glu.TessVertex a = r[(i + count - 1) % count], b = r[i % count], c = r[(i + 1) % count];
                bool ear = Cross(a, b, c) > Eps;
                for (int k = 0; k < count && ear; k++)
                {
                    Glu.TessVertex p = r[k];
                    if (p == a || p == b || p == c || Same(p, a) || Same(p, b) || Same(p, c)) continue;
                    ear = !InTriangle(p, a, b, c);
                }
                if (ear || guard < count)
                {
                    if (Math.Abs(Cross(a, b, c)) > Eps) { result.Add(a); result.Add(b); result.Add(c); }
                    r.RemoveAt(i % count);
                    i = Math.Max(0, (i % count) - 1);
                }
                else
                {
                    i = (i + 1) % count;
                }
            }
            if (r.Count == 3 && Math.Abs(Cross(r[0], r[1], r[2])) > Eps) { result.Add(r[0]); result.Add(r[1]); result.Add(r[2]); }
        }
    }
}
