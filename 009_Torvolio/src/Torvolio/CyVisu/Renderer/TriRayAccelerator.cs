/*
 * Builds a binary spatial tree over triangles and answers ray queries against it in
 * single-precision float. A Compile overload gathers triangles either from visible display lists
 * (transformed to world space, with cloned materials) or from a plain triangle list. It packs
 * vertices and faces into flat arrays, then recursively partitions a temporary per-triangle box
 * array at the midpoint of the widest axis, and bakes the final leaf order into precomputed
 * triangle records. Each query converts the ray, clips it to the scene box and walks the tree with
 * a per-thread stack: Intersection finds the closest hit and interpolates its attributes, one
 * Intersects overload attenuates shadow color through transparent faces until an opaque one is
 * found, and the other reports any hit. Compile must run before any query, and concurrent callers
 * need distinct thread IDs below the number of stacks Compile made.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Renderer
{

    /// <summary>
    /// Holds the compiled scene as parallel arrays: vertices and triangles in input order,
    /// accelTriangles in tree-leaf order, and nodes whose leaf ranges index accelTriangles. Both
    /// Compile overloads call Clear first, so recompiling replaces the previous scene instead of
    /// adding to it.
    /// </summary>
    public class TriRayAccelerator
    {
        #region Nested Types

        /// <summary>
        /// Eight floats per vertex in a 32-byte sequential layout: position, normal and texture
        /// coordinate, each narrowed to float from the source vertex types.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, Size = 32)]
        private struct PackedVertex
        {
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3)]
            public float[] pos;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3)]
            public float[] nrm;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
            public float[] tex;
            /// <summary>
            /// Copies a Vertex's position, normal and uv into new arrays; the vertex is passed by
            /// ref but only read.
            /// </summary>
            public PackedVertex(ref Vertex vtx)
            {
                pos = new float[3];
                nrm = new float[3];
                tex = new float[2];
                pos[0] = (float)vtx.x;
                pos[1] = (float)vtx.y;
                pos[2] = (float)vtx.z;
                nrm[0] = (float)vtx.nx;
                nrm[1] = (float)vtx.ny;
                nrm[2] = (float)vtx.nz;
                tex[0] = (float)vtx.u;
                tex[1] = (float)vtx.v;
            }
            /// <summary>
            /// Same packing from a Vertex3, reading its Position, Normal and TextureCoordinate
            /// vectors.
            /// </summary>
            public PackedVertex(Vertex3 vtx)
            {
                pos = new float[3];
                nrm = new float[3];
                tex = new float[2];
                pos[0] = (float)vtx.Position.x;
                pos[1] = (float)vtx.Position.y;
                pos[2] = (float)vtx.Position.z;
                nrm[0] = (float)vtx.Normal.x;
                nrm[1] = (float)vtx.Normal.y;
                nrm[2] = (float)vtx.Normal.z;
                tex[0] = (float)vtx.TextureCoordinate.x;
                tex[1] = (float)vtx.TextureCoordinate.y;
            }
        }


        /// <summary>
        /// Float copy of a ray plus the per-axis data that the slab and tree tests need: the
        /// reciprocal direction and, for each axis, which of a node's two split planes and which
        /// child the ray meets first.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, Size = 48)]
        private struct PackedRay
        {
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3, ArraySubType = UnmanagedType.R4)]
            public float[] org;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3, ArraySubType = UnmanagedType.R4)]
            public float[] dir;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3, ArraySubType = UnmanagedType.R4)]
            public float[] invdir;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3, ArraySubType = UnmanagedType.I4)]
            public int[] near;
            public PackedRay(Ray ray)
            {
                org = new float[3];
                dir = new float[3];
                invdir = new float[3];
                near = new int[3];
                org[0] = (float)ray.origin.x;
                org[1] = (float)ray.origin.y;
                org[2] = (float)ray.origin.z;
                dir[0] = (float)ray.direction.x;
                dir[1] = (float)ray.direction.y;
                dir[2] = (float)ray.direction.z;
                // Any direction component within 5e-5 of zero is pushed out to plus or minus 5e-5,
                // so invdir stays finite with magnitudes of roughly 20000 at most.
                bool denominators_too_small;
                denominators_too_small = false;
                // An exact 0 falls into this first branch and becomes -5e-5, so a zero component
                // is treated as negative and its near index becomes 1.
                if (dir[0] <= 0 && dir[0] > -5e-5f)
                {
                    dir[0] = -5e-5f;
                    denominators_too_small = true;
                }
                else if (dir[0] >= 0 && dir[0] < 5e-5f)
                {
                    dir[0] = 5e-5f;
                    denominators_too_small = true;
                }
                if (dir[1] <= 0 && dir[1] > -5e-5f)
                {
                    dir[1] = -5e-5f;
                    denominators_too_small = true;
                }
                else if (dir[1] >= 0 && dir[1] < 5e-5f)
                {
                    dir[1] = 5e-5f;
                    denominators_too_small = true;
                }
                if (dir[2] <= 0 && dir[2] > -5e-5f)
                {
                    dir[2] = -5e-5f;
                    denominators_too_small = true;
                }
                else if (dir[2] >= 0 && dir[2] < 5e-5f)
                {
                    dir[2] = 5e-5f;
                    denominators_too_small = true;
                }
                // Clamping changes the direction's length, so it is renormalized here. When
                // nothing was clamped, the direction keeps the length the caller gave, and every
                // distance computed from this ray is in units of that length.
                if (denominators_too_small)
                {
                    float normalize_me;
                    normalize_me = 1 / (float)System.Math.Sqrt(dir[0] * dir[0] + dir[1] * dir[1] + dir[2] * dir[2]);
                    dir[0] *= normalize_me;
                    dir[1] *= normalize_me;
                    dir[2] *= normalize_me;
                }
                invdir[0] = 1 / (dir[0]);
                invdir[1] = 1 / (dir[1]);
                invdir[2] = 1 / (dir[2]);
                // near[a] is 0 for a positive component and 1 otherwise. It picks
                // splitPlanes[near] as the plane reached first and leftChild + near as the child
                // visited first. For example, dir.x = 0.7 gives near[0] = 0, so along x the left
                // child comes first.
                near[0] = (dir[0] > 0) ? 0 : 1;
                near[1] = (dir[1] > 0) ? 0 : 1;
                near[2] = (dir[2] > 0) ? 0 : 1;
            }
        }


        /// <summary>
        /// Axis-aligned box stored as its min and max corners; it serves as the scene bounds, as
        /// the node bounds during the build, and for the ray's first clip.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, Size = 24)]
        private struct PackedBBox
        {
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3, ArraySubType = UnmanagedType.R4)]
            public float[] vmin;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3, ArraySubType = UnmanagedType.R4)]
            public float[] vmax;
            /// <summary>
            /// Tight box around the three positions of one triangle.
            /// </summary>
            public PackedBBox(ref PackedVertex p1, ref PackedVertex p2, ref PackedVertex p3)
            {
                vmin = new float[3];
                vmax = new float[3];
                vmin[0] = vmax[0] = p1.pos[0];
                vmin[1] = vmax[1] = p1.pos[1];
                vmin[2] = vmax[2] = p1.pos[2];
                for (int i = 0; i < 3; i++)
                {
                    if (p2.pos[i] < vmin[i]) vmin[i] = p2.pos[i];
                    if (p3.pos[i] < vmin[i]) vmin[i] = p3.pos[i];
                    if (p2.pos[i] > vmax[i]) vmax[i] = p2.pos[i];
                    if (p3.pos[i] > vmax[i]) vmax[i] = p3.pos[i];
                }
            }
            /// <summary>
            /// The int argument is ignored and only selects this overload, which makes an inverted
            /// empty box (min 1e30, max -1e30) for Add to grow from. A box still in this state
            /// fails every Intersection test: the x entry distance comes out hugely positive and
            /// the y exit hugely negative.
            /// </summary>
            public PackedBBox(int dummy)
            {
                vmin = new float[3];
                vmax = new float[3];
                vmin[0] = vmin[1] = vmin[2] = 1e30f;
                vmax[0] = vmax[1] = vmax[2] = -1e30f;
            }
            /// <summary>
            /// Deep copy with new arrays, so BuildTree can narrow a child box without altering its
            /// parent.
            /// </summary>
            public PackedBBox(ref PackedBBox bbox)
            {
                vmin = new float[3];
                vmax = new float[3];
                vmin[0] = bbox.vmin[0];
                vmin[1] = bbox.vmin[1];
                vmin[2] = bbox.vmin[2];
                vmax[0] = bbox.vmax[0];
                vmax[1] = bbox.vmax[1];
                vmax[2] = bbox.vmax[2];
            }
            /// <summary>
            /// Slab test: it intersects the ray's parameter ranges for the x, y and z slabs,
            /// swapping min and max per axis by the sign of invdir. On overlap with (t0, t1) it
            /// overwrites t0 and t1 with the box's own entry and exit distances, which are not
            /// clipped to the incoming range. t0 is negative when the origin is inside the box.
            /// Example along x alone: origin 0, invdir 0.5 and box x in [2, 6] give the range [1,
            /// 3].
            /// </summary>
            public bool Intersection(ref PackedRay ray, ref float t0, ref float t1)
            {
                float x0, x1;
                if (ray.invdir[0] >= 0)
                {
                    x0 = (vmin[0] - ray.org[0]) * ray.invdir[0];
                    x1 = (vmax[0] - ray.org[0]) * ray.invdir[0];
                }
                else
                {
                    x0 = (vmax[0] - ray.org[0]) * ray.invdir[0];
                    x1 = (vmin[0] - ray.org[0]) * ray.invdir[0];
                }
                float y0, y1;
                if (ray.invdir[1] >= 0)
                {
                    y0 = (vmin[1] - ray.org[1]) * ray.invdir[1];
                    y1 = (vmax[1] - ray.org[1]) * ray.invdir[1];
                }
                else
                {
                    y0 = (vmax[1] - ray.org[1]) * ray.invdir[1];
                    y1 = (vmin[1] - ray.org[1]) * ray.invdir[1];
                }
                // Disjoint x and y ranges mean the ray passes beside the box.
                if (x0 > y1 || y0 > x1)
                {
                    return false;
                }
                // Narrows [x0, x1] to the overlap of the x and y ranges before the z slab is
                // tested.
                if (y0 > x0) x0 = y0;
                if (y1 < x1) x1 = y1;
                float z0, z1;
                if (ray.invdir[2] >= 0)
                {
                    z0 = (vmin[2] - ray.org[2]) * ray.invdir[2];
                    z1 = (vmax[2] - ray.org[2]) * ray.invdir[2];
                }
                else
                {
                    z0 = (vmax[2] - ray.org[2]) * ray.invdir[2];
                    z1 = (vmin[2] - ray.org[2]) * ray.invdir[2];
                }
                if (x0 > z1 || z0 > x1)
                {
                    return false;
                }
                if (z0 > x0) x0 = z0;
                if (z1 < x1) x1 = z1;
                // The box range is accepted only if it overlaps the caller's open interval (t0,
                // t1); otherwise t0 and t1 are left unchanged.
                if ((x0 < t1) && (x1 > t0))
                {
                    t0 = x0;
                    t1 = x1;
                    return true;
                }
                return false;
            }
            /// <summary>
            /// Returns the box to the inverted empty state of the int constructor.
            /// </summary>
            public void Reset()
            {
                vmin[0] = vmin[1] = vmin[2] = 1e30f;
                vmax[0] = vmax[1] = vmax[2] = -1e30f;
            }
            /// <summary>
            /// Grows the box to include one triangle; Compile calls it for each kept face to build
            /// sceneBox.
            /// </summary>
            public void Add(ref PackedVertex p1, ref PackedVertex p2, ref PackedVertex p3)
            {
                for (int i = 0; i < 3; i++)
                {
                    if (p1.pos[i] < vmin[i]) vmin[i] = p1.pos[i];
                    if (p2.pos[i] < vmin[i]) vmin[i] = p2.pos[i];
                    if (p3.pos[i] < vmin[i]) vmin[i] = p3.pos[i];
                    if (p1.pos[i] > vmax[i]) vmax[i] = p1.pos[i];
                    if (p2.pos[i] > vmax[i]) vmax[i] = p2.pos[i];
                    if (p3.pos[i] > vmax[i]) vmax[i] = p3.pos[i];
                }
            }
            /// <summary>
            /// Returns 0, 1 or 2 for the widest extent. Ties go to the later axis, so x wins only
            /// when it is strictly widest, and a cube returns 2.
            /// </summary>
            public int LargestAxis()
            {
                float d_x = vmax[0] - vmin[0];
                float d_y = vmax[1] - vmin[1];
                float d_z = vmax[2] - vmin[2];
                if (d_x > d_y && d_x > d_z)
                {
                    return 0;
                }
                else
                    if (d_y > d_z)
                    {
                        return 1;
                    }
                    else
                    {
                        return 2;
                    }
            }
            /// <summary>
            /// Midpoint along one axis, used by BuildTree as the split position; for example, vmin
            /// 2 and vmax 10 give 6.
            /// </summary>
            public float Center(int axis)
            {
                return (vmax[axis] + vmin[axis]) * 0.5f;
            }
        }


        /// <summary>
        /// Per-face record kept in input order. The v fields index vertices, mat indexes materials,
        /// and nrm is the face normal, which serves the facing tests and is reported as the
        /// geometry normal.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, Size = 16)]
        private struct PackedTriangle
        {
            public uint v1, v2, v3, mat;
            public float nrm_x, nrm_y, nrm_z;
            /// <summary>
            /// In the display-list Compile this is the ordinal of the contributing display list,
            /// which equals mat. In the triangle-list Compile it is the face's index among the kept
            /// faces.
            /// </summary>
            public uint objID;
            public PackedTriangle(uint idx1, uint idx2, uint idx3, uint matID, Vector3 nrm, uint id)
            {
                v1 = idx1;
                v2 = idx2;
                v3 = idx3;
                mat = matID;
                nrm_x = (float)nrm.x;
                nrm_y = (float)nrm.y;
                nrm_z = (float)nrm.z;
                objID = id;
            }
        }


        /// <summary>
        /// Precomputed form of one triangle for ray tests. Its plane is scaled so the coefficient
        /// on the dominant normal axis is 1, and the inside test runs in 2D after projecting onto
        /// the other two axes. These records are stored in tree-leaf order.
        /// </summary>
        private struct AccelTriangle
        {
            /// <summary>
            /// nu, nv and nd are the plane's coefficients divided by the normal's dominant
            /// component. Points on the plane satisfy p[axis] + nu*p[u] + nv*p[v] = nd, where u and
            /// v are the two axes that follow axis in AxisCycle.
            /// </summary>
            float nu;
            float nv;
            float nd;
            /// <summary>
            /// Dominant normal axis, 0, 1 or 2; this is the coordinate dropped when projecting.
            /// </summary>
            uint axis;
            /// <summary>
            /// bnu, bnv, cnu and cnv map a projected offset from the first vertex to the weights of
            /// the second and third vertices; au and av are the first vertex's projected
            /// coordinates.
            /// </summary>
            float bnu;
            float bnv;
            float au;
            /// <summary>
            /// Set to 1 when the material's transparency exceeds 0.01 or its texture has an alpha
            /// channel; the shadow query uses it to decide whether a hit blocks light completely.
            /// </summary>
            public ushort transparent;
            public ushort alphaTextured;
            float cnu;
            float cnv;
            float av;
            /// <summary>
            /// Index of this face in triangles, which lets a tree-ordered record reach its
            /// vertices, face normal and material.
            /// </summary>
            public uint user;
            public AccelTriangle(ref PackedVertex v1, ref PackedVertex v2, ref PackedVertex v3, uint userData, bool usesTransparency, bool hasAlphaTexture)
            {
                // e0 and e1 are the edges from the first vertex to the second and third, and n is
                // e1 × e0 normalized. Its sign does not matter, because every stored plane value
                // is divided by n[axis].
                float[] e0 = new float[3];
                float[] e1 = new float[3];
                float[] n = new float[3];
                e0[0] = v2.pos[0] - v1.pos[0];
                e0[1] = v2.pos[1] - v1.pos[1];
                e0[2] = v2.pos[2] - v1.pos[2];
                e1[0] = v3.pos[0] - v1.pos[0];
                e1[1] = v3.pos[1] - v1.pos[1];
                e1[2] = v3.pos[2] - v1.pos[2];
                n[0] = e1[1] * e0[2] - e1[2] * e0[1];
                n[1] = e1[2] * e0[0] - e1[0] * e0[2];
                n[2] = e1[0] * e0[1] - e1[1] * e0[0];
                float norm = (float)System.Math.Sqrt(n[0] * n[0] + n[1] * n[1] + n[2] * n[2]);
                n[0] /= norm;
                n[1] /= norm;
                n[2] /= norm;
                // The axis just computes the dominant direction.
                axis = 2;
                // Picks the component with the largest magnitude, with ties going to the later
                // axis. Example: n = (0.2, 0.9, 0.4) gives axis 1, so u = 2 and v = 0.
                float absn0 = System.Math.Abs(n[0]);
                float absn1 = System.Math.Abs(n[1]);
                float absn2 = System.Math.Abs(n[2]);
                if ((absn0 > absn1) && (absn0 > absn2))
                {
                    axis = 0;
                }
                else if (absn1 > absn2)
                {
                    axis = 1;
                }

                // AxisCycle[axis+1] and AxisCycle[axis+2] give the two remaining axes in cyclic
                // order: 0 gives (1, 2), 1 gives (2, 0) and 2 gives (0, 1).
                int nu2 = TriRayAccelerator.AxisCycle[axis + 1];
                int nv2 = TriRayAccelerator.AxisCycle[axis + 2];

                float nadiv = 1 / (n[axis]);
                nu = n[nu2] * nadiv;
                nv = n[nv2] * nadiv;
                // nd is the plane offset n·v1, scaled in the same way as nu and nv.
                nd = (n[0] * v1.pos[0] + n[1] * v1.pos[1] + n[2] * v1.pos[2]) * nadiv;

                float e1u = e1[nu2];
                float e1v = e1[nv2];
                float e0u = e0[nu2];
                float e0v = e0[nv2];

                // Inverse of the 2D determinant of the projected edges. Solving H = uu*e0 + vv*e1
                // by Cramer's rule gives uu = (Hv*e1u - Hu*e1v)*norm2 and vv = (Hu*e0v -
                // Hv*e0u)*norm2, and the four coefficients below encode exactly these.
                float norm2 = 1 / (e1u * e0v - e1v * e0u);
                bnu = e1u * norm2;
                bnv = -e1v * norm2;
                cnu = e0v * norm2;
                cnv = -e0u * norm2;

                au = v1.pos[nu2];
                av = v1.pos[nv2];
                alphaTextured = (hasAlphaTexture) ? (ushort)1 : (ushort)0;
                // Alpha textures also count as transparent, so the shadow query samples them
                // instead of treating the face as opaque.
                transparent = (usesTransparency || hasAlphaTexture) ? (ushort)1 : (ushort)0;
                user = userData;
            }

            /// <summary>
            /// Closest-hit test. t carries the best distance so far in and the new distance out; it
            /// is overwritten together with u, v and userData only on a hit in [0, t]. u weights
            /// the second vertex and v the third, so the hit point is v1 + u*(v2 - v1) + v*(v3 -
            /// v1).
            /// </summary>
            public bool Intersection(ref PackedRay ray, ref float u, ref float v, ref float t, ref uint userData)
            {

                int nu2 = TriRayAccelerator.AxisCycle[axis + 1];
                int nv2 = TriRayAccelerator.AxisCycle[axis + 2];

                // Solves the scaled plane equation along the ray: the numerator is nd minus the
                // origin's (axis, u, v) combination, and the denominator is the same combination
                // of the direction.
                float coef = 1 / (ray.dir[axis] + nu * ray.dir[nu2] + nv * ray.dir[nv2]);
                float dist = (nd - ray.org[axis] - nu * ray.org[nu2] - nv * ray.org[nv2]) * coef;

                // Hits behind the origin or beyond the current best are rejected before any
                // barycentric work.
                if ((dist < 0) || (dist > t)) return false;

                // Hu and Hv are the hit point projected onto the u/v plane, measured from the
                // first vertex.
                float Hu = ray.org[nu2] + dist * ray.dir[nu2] - au;
                float Hv = ray.org[nv2] + dist * ray.dir[nv2] - av;

                // Inside test: both weights must be nonnegative and their sum at most 1. Example:
                // weights 0.3 and 0.5 pass, while 0.6 and 0.5 sum to 1.1 and fail.
                float uu = Hv * bnu + Hu * bnv;
                if (uu < 0) return false;

                float vv = Hu * cnu + Hv * cnv;
                if (vv < 0) return false;

                if ((uu + vv) > 1) return false;

                u = uu;
                v = vv;
                t = dist;
                userData = user;
                return true;
            }

            /// <summary>
            /// Any-hit variant with the same math but a fixed maxDist. It returns no distance or
            /// user value, and it accepts vv down to -5e-5 instead of 0.
            /// </summary>
            public bool Intersects(ref PackedRay ray, float maxDist, ref float u, ref float v)
            {

                int nu2 = TriRayAccelerator.AxisCycle[axis + 1];
                int nv2 = TriRayAccelerator.AxisCycle[axis + 2];

                float coef = 1 / (ray.dir[axis] + nu * ray.dir[nu2] + nv * ray.dir[nv2]);
                float dist = (nd - ray.org[axis] - nu * ray.org[nu2] - nv * ray.org[nv2]) * coef;

                if ((dist < 0) || (dist > maxDist)) return false;

                float Hu = ray.org[nu2] + dist * ray.dir[nu2] - au;
                float Hv = ray.org[nv2] + dist * ray.dir[nv2] - av;


                float uu = Hv * bnu + Hu * bnv;
                if (uu < 0) return false;

                float vv = Hu * cnu + Hv * cnv;
                if (vv < -5e-5f) return false;

                if ((uu + vv) > 1) return false;

                u = uu;
                v = vv;
                return true;
            }
        }

        /// <summary>
        /// Build-time record of a triangle's bounding box, box center and original index. BuildTree
        /// reorders these records in place, and their final order becomes the order of
        /// accelTriangles.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, Size = 40)]
        private struct TempTriangle
        {
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3, ArraySubType = UnmanagedType.R4)]
            public float[] vmin;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3, ArraySubType = UnmanagedType.R4)]
            public float[] vmax;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3, ArraySubType = UnmanagedType.R4)]
            public float[] center;
            public int triaID;
            public TempTriangle(ref PackedVertex p1, ref PackedVertex p2, ref PackedVertex p3, int ID)
            {
                vmin = new float[3];
                vmax = new float[3];
                center = new float[3];
                vmin[0] = vmax[0] = p1.pos[0];
                vmin[1] = vmax[1] = p1.pos[1];
                vmin[2] = vmax[2] = p1.pos[2];
                for (int i = 0; i < 3; i++)
                {
                    if (p2.pos[i] < vmin[i]) vmin[i] = p2.pos[i];
                    if (p3.pos[i] < vmin[i]) vmin[i] = p3.pos[i];
                    if (p2.pos[i] > vmax[i]) vmax[i] = p2.pos[i];
                    if (p3.pos[i] > vmax[i]) vmax[i] = p3.pos[i];
                }
                // A box thinner than 5e-5 along an axis is widened by 5e-5 on each side; for
                // example, a triangle lying in z = 3 gets the z range [2.99995, 3.00005].
                for (int i = 0; i < 3; i++)
                {
                    if (System.Math.Abs(vmax[i] - vmin[i]) < 0.00005f)
                    {
                        vmin[i] -= 0.00005f;
                        vmax[i] += 0.00005f;
                    }
                }
                // The center is the box midpoint, not the vertex average; BuildTree compares it
                // against the split position.
                center[0] = (vmax[0] + vmin[0]) * 0.5f;
                center[1] = (vmax[1] + vmin[1]) * 0.5f;
                center[2] = (vmax[2] + vmin[2]) * 0.5f;
                triaID = ID;
            }
        }

        /// <summary>
        /// Tree node: axis 0 to 2 marks an inner node split along that axis, and 3 marks a leaf.
        /// Its children are stored as a pair at leftChild and leftChild + 1.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        private struct TreeNode
        {
            public int axis;
            /// <summary>
            /// splitPlanes[0] is the upper extent along axis of the left child's faces, and
            /// splitPlanes[1] is the lower extent of the right child's faces. The two can overlap
            /// or leave a gap.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2, ArraySubType = UnmanagedType.R4)]
            public float[] splitPlanes;
            public int leftChild;
            /// <summary>
            /// trias is the first index into tempTriangles during the build and into accelTriangles
            /// afterwards. An inner node keeps the range it had as a leaf, so readers must check
            /// axis == 3 first.
            /// </summary>
            public int trias;
            public int triaCount;
            public TreeNode(int axis)
            {
                this.axis = axis;
                this.splitPlanes = new float[2];
                this.leftChild = 0;
                this.trias = 0;
                this.triaCount = 0;
            }
        }



        /// <summary>
        /// Explicit traversal stack for one thread index. Each entry holds a node to resume and the
        /// near and far distances to resume it with.
        /// </summary>
        private struct TreeStack
        {
            public int[] NodeStack;
            public float[] NearStack;
            public float[] FarStack;
            public TreeStack(int cnt)
            {
                NodeStack = new int[cnt];
                NearStack = new float[cnt];
                FarStack = new float[cnt];
            }
        }

        /// <summary>
        /// Output of the closest-hit query; it is filled only when Intersection returns true.
        /// </summary>
        public struct IntersectionResult
        {
            /// <summary>
            /// hit position
            /// </summary>
            public float pos_x;
            public float pos_y;
            public float pos_z;
            /// <summary>
            /// hit normal
            /// </summary>
            public float nrm_x;
            public float nrm_y;
            public float nrm_z;
            /// <summary>
            /// texture coord of hitpoint
            /// </summary>
            public float tex_x;
            public float tex_y;
            /// <summary>
            /// geometry normal
            /// </summary>
            public float fnrm_x;
            public float fnrm_y;
            public float fnrm_z;
            /// <summary>
            /// material
            /// </summary>
            public IMaterial mat;
            /// <summary>
            /// Copied from the hit face's PackedTriangle objID.
            /// </summary>
            public uint objID;
        }
        #endregion



        /// <summary>
        /// Nodes holding this many triangles or fewer are not split any further.
        /// </summary>
        private const int MinLeafTriangles = 2;
        /// <summary>
        /// Recursion stops at this depth, which also bounds the traversal stack: pending entries
        /// come from distinct tree levels, so no more than this many are ever pushed.
        /// </summary>
        private const int MaxTreeDepth = 32;
        /// <summary>
        /// Shared tolerance: it is the squared-length threshold below which a vertex normal counts
        /// as missing, and the band within which two hit distances count as equal.
        /// </summary>
        private const float Epsilon = 0.00005f;


        /// <summary>
        /// Bounds of all kept triangles; every query clips its ray against this box first.
        /// </summary>
        private TriRayAccelerator.PackedBBox sceneBox;
        /// <summary>
        /// Each Compile first sets this to the total face count of the input to size the arrays,
        /// then resets it and recounts only the kept faces. The tree and accelTriangles use the
        /// recounted value.
        /// </summary>
        private int triangleCount;
        private int vertexCount;
        /// <summary>
        /// One cloned material per contributing display list, indexed by PackedTriangle.mat. It is
        /// null after the triangle-list Compile, and Clear disposes its entries.
        /// </summary>
        private List<IMaterial> materials;

        private TriRayAccelerator.PackedVertex[] vertices;
        private TriRayAccelerator.PackedTriangle[] triangles;
        /// <summary>
        /// Needed only while Compile runs; it is set to null once accelTriangles has been built
        /// from it.
        /// </summary>
        private TriRayAccelerator.TempTriangle[] tempTriangles;
        private TriRayAccelerator.AccelTriangle[] accelTriangles;
        private TriRayAccelerator.TreeNode[] nodes;
        /// <summary>
        /// Number of nodes in use out of nodeCapacity slots. After the build the array is trimmed
        /// so the two values match.
        /// </summary>
        private int nodeCount;
        private int nodeCapacity;

        /// <summary>
        /// Repeats the first two axes, so AxisCycle[a + 1] and AxisCycle[a + 2] name the other two
        /// axes without a modulo.
        /// </summary>
        private static readonly int[] AxisCycle = new int[] { 0, 1, 2, 0, 1 };
        /// <summary>
        /// Indexed by the threadID passed to each query. Each stack is overwritten in place, so
        /// concurrent queries must use different IDs.
        /// </summary>
        private TriRayAccelerator.TreeStack[] stacks;

        #region Compilation

        /// <summary>
        /// Builds the tree from display lists in two passes that apply the same filter: at least
        /// one face, at least three vertices and a visible scene node. The first pass sizes the
        /// arrays and the second fills them, so the order of the lists fixes vertex offsets and
        /// material indices. threadCount sets how many traversal stacks exist, and thus which
        /// thread IDs queries may use.
        /// </summary>
        public void Compile(IDisplayListList drawableObjects, int threadCount)
        {
            // Disposes the materials of any previous compile before anything is rebuilt.
            Clear();
            sceneBox = new PackedBBox(0);
            int objectCount = 0;
            foreach (IDisplayList dis in drawableObjects)
            {
                if ((dis.FaceCount == 0) || (dis.VertexCount < 3)) continue;
                if (!dis.SceneNode.Visible) continue;
                triangleCount += dis.FaceCount;
                vertexCount += dis.VertexCount;
                objectCount++;
            }
            // With no faces, the arrays stay null and sceneBox stays inverted, so every query
            // exits at its scene-box test.
            if (triangleCount == 0)
            {
                return;
            }
            materials = new List<IMaterial>(objectCount);
            vertices = new PackedVertex[vertexCount];
            triangles = new PackedTriangle[triangleCount];
            tempTriangles = new TempTriangle[triangleCount];

            int vtxComputed = 0;
            // The count restarts so that it advances only for faces that survive the degeneracy
            // checks below.
            triangleCount = 0;
            uint materialID = 0;
            Vector3 vec1 = new Vector3();
            Vector3 vec2 = new Vector3();
            Vector3 vec3 = new Vector3();
            foreach (IDisplayList dis in drawableObjects)
            {
                if ((dis.FaceCount == 0) || (dis.VertexCount < 3)) continue;
                if (!dis.SceneNode.Visible) continue;
                for (int j = 0; j < dis.VertexCount; j++)
                {
                    Vertex vtx = dis.Vertices.GetItem(j);
                    // Moves positions and normals to world space and texture coordinates through
                    // the node's texture matrix before packing.
                    vtx.Transform(dis.SceneNode.WorldTransform, dis.SceneNode.TextureTransform.Matrix);
                    vertices[vtxComputed + j] = new PackedVertex(ref vtx);
                }
                for (int i = 0; i < dis.FaceCount; i++)
                {
                    int vtxID1 = 0, vtxID2 = 0, vtxID3 = 0;
                    dis.GetFace(i, ref vtxID1, ref vtxID2, ref vtxID3);
                    // Face indices are local to the display list; adding vtxComputed moves them
                    // into this list's block of vertices.
                    vtxID1 += vtxComputed;
                    vtxID2 += vtxComputed;
                    vtxID3 += vtxComputed;
                    vec1.x = vertices[vtxID2].pos[0] - vertices[vtxID1].pos[0];
                    vec1.y = vertices[vtxID2].pos[1] - vertices[vtxID1].pos[1];
                    vec1.z = vertices[vtxID2].pos[2] - vertices[vtxID1].pos[2];
                    // A face is skipped when either edge vector or their cross product gives a
                    // Normalize result below 1e-05. A skipped face leaves its slots in triangles
                    // and tempTriangles unused.
                    if (vec1.Normalize() < 1e-05) continue;
                    vec2.x = vertices[vtxID3].pos[0] - vertices[vtxID1].pos[0];
                    vec2.y = vertices[vtxID3].pos[1] - vertices[vtxID1].pos[1];
                    vec2.z = vertices[vtxID3].pos[2] - vertices[vtxID1].pos[2];
                    if (vec2.Normalize() < 1e-05) continue;
                    vec3.x = vec1.y * vec2.z - vec1.z * vec2.y;
                    vec3.y = vec1.z * vec2.x - vec1.x * vec2.z;
                    vec3.z = vec1.x * vec2.y - vec1.y * vec2.x;
                    if (vec3.Normalize() < 1e-05) continue;
                    // From here on, the face normal is the one the display list supplies,
                    // transformed with the inverse world matrix; the cross product above only
                    // served the degeneracy test.
                    dis.GetFaceNormal(i, vec3);
                    vec3.TransformNormal(dis.SceneNode.WorldTransform.InverseMatrix);
                    // A vertex normal whose squared length is under Epsilon counts as missing and
                    // takes the face normal instead.
                    if (vertices[vtxID1].nrm[0] * vertices[vtxID1].nrm[0] + vertices[vtxID1].nrm[1] * vertices[vtxID1].nrm[1] + vertices[vtxID1].nrm[2] * vertices[vtxID1].nrm[2] < Epsilon)
                    {
                        vertices[vtxID1].nrm[0] = (float)vec3.x;
                        vertices[vtxID1].nrm[1] = (float)vec3.y;
                        vertices[vtxID1].nrm[2] = (float)vec3.z;
                    }
                    if (vertices[vtxID2].nrm[0] * vertices[vtxID2].nrm[0] + vertices[vtxID2].nrm[1] * vertices[vtxID2].nrm[1] + vertices[vtxID2].nrm[2] * vertices[vtxID2].nrm[2] < Epsilon)
                    {
                        vertices[vtxID2].nrm[0] = (float)vec3.x;
                        vertices[vtxID2].nrm[1] = (float)vec3.y;
                        vertices[vtxID2].nrm[2] = (float)vec3.z;
                    }
                    if (vertices[vtxID3].nrm[0] * vertices[vtxID3].nrm[0] + vertices[vtxID3].nrm[1] * vertices[vtxID3].nrm[1] + vertices[vtxID3].nrm[2] * vertices[vtxID3].nrm[2] < Epsilon)
                    {
                        vertices[vtxID3].nrm[0] = (float)vec3.x;
                        vertices[vtxID3].nrm[1] = (float)vec3.y;
                        vertices[vtxID3].nrm[2] = (float)vec3.z;
                    }
                    // swap normal direction if inverted, otherwise the lighting will be badly shaded
                    if (vertices[vtxID1].nrm[0] * vec3.x + vertices[vtxID1].nrm[1] * vec3.y + vertices[vtxID1].nrm[2] * vec3.z < 0)
                    {
                        // Vertices are shared among a list's faces, so a later face can flip the
                        // same normal back again.
                        vertices[vtxID1].nrm[0] = -vertices[vtxID1].nrm[0];
                        vertices[vtxID1].nrm[1] = -vertices[vtxID1].nrm[1];
                        vertices[vtxID1].nrm[2] = -vertices[vtxID1].nrm[2];
                    }
                    if (vertices[vtxID2].nrm[0] * vec3.x + vertices[vtxID2].nrm[1] * vec3.y + vertices[vtxID2].nrm[2] * vec3.z < 0)
                    {
                        vertices[vtxID2].nrm[0] = -vertices[vtxID2].nrm[0];
                        vertices[vtxID2].nrm[1] = -vertices[vtxID2].nrm[1];
                        vertices[vtxID2].nrm[2] = -vertices[vtxID2].nrm[2];
                    }
                    if (vertices[vtxID3].nrm[0] * vec3.x + vertices[vtxID3].nrm[1] * vec3.y + vertices[vtxID3].nrm[2] * vec3.z < 0)
                    {
                        vertices[vtxID3].nrm[0] = -vertices[vtxID3].nrm[0];
                        vertices[vtxID3].nrm[1] = -vertices[vtxID3].nrm[1];
                        vertices[vtxID3].nrm[2] = -vertices[vtxID3].nrm[2];
                    }
                    // mat is materials.Count before this list's clone is appended after the face
                    // loop, so it equals that clone's future index. materialID advances in step,
                    // so objID holds the same value.
                    triangles[triangleCount] = new PackedTriangle((uint)vtxID1, (uint)vtxID2, (uint)vtxID3, (uint)materials.Count, vec3, materialID);
                    // triaID records the kept-face index, which survives the reordering done
                    // during the build.
                    tempTriangles[triangleCount] = new TempTriangle(ref vertices[vtxID1], ref vertices[vtxID2], ref vertices[vtxID3], triangleCount); // triangle ID
                    sceneBox.Add(ref vertices[vtxID1], ref vertices[vtxID2], ref vertices[vtxID3]);
                    triangleCount++;
                }
                materials.Add(dis.Material.Clone(false));
                // The offset advances by the list's full vertex count even when some of its faces
                // were skipped, because the vertices were all packed.
                vtxComputed += dis.VertexCount;
                materialID++;
            }

            // Node 0 starts as a leaf holding every triangle. The capacity starts at the triangle
            // count (at least 1) and grows in AddNode when needed.
            nodeCount = 1;
            nodeCapacity = System.Math.Max(triangleCount, 1);
            nodes = new TreeNode[nodeCapacity];
            // Axis 3 makes the root a leaf until BuildTree splits it.
            nodes[0] = new TreeNode(axis: 3);
            nodes[0].trias = 0;
            nodes[0].triaCount = triangleCount;

            // BuildTree permutes tempTriangles over [0, triangleCount) and leaves each leaf's
            // trias and triaCount as a range in that permuted order.
            this.BuildTree(0, ref sceneBox, 0);
            // the indices in temporary triangle array now represent the original user indices, so assign them to the final tree as user data
            accelTriangles = new AccelTriangle[triangleCount];
            // accelTriangles[i] is built from tempTriangles[i], so leaf ranges index
            // accelTriangles directly, while the user value carries the index back into triangles.
            for (int i = 0; i < triangleCount; i++)
            {
                accelTriangles[i] = new AccelTriangle(ref vertices[triangles[tempTriangles[i].triaID].v1], ref vertices[triangles[tempTriangles[i].triaID].v2], ref vertices[triangles[tempTriangles[i].triaID].v3], (uint)tempTriangles[i].triaID,
                    (materials[(int)triangles[tempTriangles[i].triaID].mat].Transparency > 0.01), materials[(int)triangles[tempTriangles[i].triaID].mat].BaseTexture != null && materials[(int)triangles[tempTriangles[i].triaID].mat].BaseTexture.AlphaChannel);
            }
            tempTriangles = null;
            // Drops the spare capacity left from growth; AddNode is not called after this point.
            System.Array.Resize(ref nodes, nodeCount);
            nodeCapacity = nodeCount;
            // Creates one stack per thread index from 0 to threadCount - 1, each with 64 slots.
            stacks = new TreeStack[threadCount];
            for (int i = 0; i < threadCount; i++)
            {
                stacks[i] = new TreeStack(MaxTreeDepth + 32);
            }
        }



        /// <summary>
        /// Builds the tree from a flat triangle list. Each triangle gets three vertices of its own,
        /// no materials are kept, and every face gets mat 0 and no transparency. Only one traversal
        /// stack is made, so queries must pass threadID 0.
        /// </summary>
        public void Compile(VertexTriangle3List trias)
        {
            Clear();
            sceneBox = new PackedBBox(0);
            triangleCount = trias.Count;
            vertexCount = trias.Count * 3;
            if (triangleCount == 0)
            {
                return;
            }

            vertices = new PackedVertex[vertexCount];
            triangles = new PackedTriangle[triangleCount];
            tempTriangles = new TempTriangle[triangleCount];
            triangleCount = 0;

            Vector3 vec1 = new Vector3();
            Vector3 vec2 = new Vector3();
            Vector3 vec3 = new Vector3();
            for (int i = 0; i < trias.Count; i++)
            {
                // Vertex slots follow the kept-face count rather than i, so a skipped triangle's
                // vertices are overwritten by the next triangle, and the kept faces fill the front
                // of vertices.
                int vtxID1 = triangleCount * 3;
                int vtxID2 = triangleCount * 3 + 1;
                int vtxID3 = triangleCount * 3 + 2;
                vertices[vtxID1] = new PackedVertex(trias[i].p1);
                vertices[vtxID2] = new PackedVertex(trias[i].p2);
                vertices[vtxID3] = new PackedVertex(trias[i].p3);
                vec1.x = vertices[vtxID2].pos[0] - vertices[vtxID1].pos[0];
                vec1.y = vertices[vtxID2].pos[1] - vertices[vtxID1].pos[1];
                vec1.z = vertices[vtxID2].pos[2] - vertices[vtxID1].pos[2];
                // Same degeneracy checks as the display-list path, except that here the cross
                // product itself is kept as the face normal.
                if (vec1.Normalize() < 1e-05) continue;
                vec2.x = vertices[vtxID3].pos[0] - vertices[vtxID1].pos[0];
                vec2.y = vertices[vtxID3].pos[1] - vertices[vtxID1].pos[1];
                vec2.z = vertices[vtxID3].pos[2] - vertices[vtxID1].pos[2];
                if (vec2.Normalize() < 1e-05) continue;
                vec3.x = vec1.y * vec2.z - vec1.z * vec2.y;
                vec3.y = vec1.z * vec2.x - vec1.x * vec2.z;
                vec3.z = vec1.x * vec2.y - vec1.y * vec2.x;
                if (vec3.Normalize() < 1e-05) continue;
                if (vertices[vtxID1].nrm[0] * vertices[vtxID1].nrm[0] + vertices[vtxID1].nrm[1] * vertices[vtxID1].nrm[1] + vertices[vtxID1].nrm[2] * vertices[vtxID1].nrm[2] < Epsilon)
                {
                    vertices[vtxID1].nrm[0] = (float)vec3.x;
                    vertices[vtxID1].nrm[1] = (float)vec3.y;
                    vertices[vtxID1].nrm[2] = (float)vec3.z;
                }
                if (vertices[vtxID2].nrm[0] * vertices[vtxID2].nrm[0] + vertices[vtxID2].nrm[1] * vertices[vtxID2].nrm[1] + vertices[vtxID2].nrm[2] * vertices[vtxID2].nrm[2] < Epsilon)
                {
                    vertices[vtxID2].nrm[0] = (float)vec3.x;
                    vertices[vtxID2].nrm[1] = (float)vec3.y;
                    vertices[vtxID2].nrm[2] = (float)vec3.z;
                }
                if (vertices[vtxID3].nrm[0] * vertices[vtxID3].nrm[0] + vertices[vtxID3].nrm[1] * vertices[vtxID3].nrm[1] + vertices[vtxID3].nrm[2] * vertices[vtxID3].nrm[2] < Epsilon)
                {
                    vertices[vtxID3].nrm[0] = (float)vec3.x;
                    vertices[vtxID3].nrm[1] = (float)vec3.y;
                    vertices[vtxID3].nrm[2] = (float)vec3.z;
                }
                // swap normal direction if inverted, otherwise the lighting will be badly shaded
                if (vertices[vtxID1].nrm[0] * vec3.x + vertices[vtxID1].nrm[1] * vec3.y + vertices[vtxID1].nrm[2] * vec3.z < 0)
                {
                    vertices[vtxID1].nrm[0] = -vertices[vtxID1].nrm[0];
                    vertices[vtxID1].nrm[1] = -vertices[vtxID1].nrm[1];
                    vertices[vtxID1].nrm[2] = -vertices[vtxID1].nrm[2];
                }
                if (vertices[vtxID2].nrm[0] * vec3.x + vertices[vtxID2].nrm[1] * vec3.y + vertices[vtxID2].nrm[2] * vec3.z < 0)
                {
                    vertices[vtxID2].nrm[0] = -vertices[vtxID2].nrm[0];
                    vertices[vtxID2].nrm[1] = -vertices[vtxID2].nrm[1];
                    vertices[vtxID2].nrm[2] = -vertices[vtxID2].nrm[2];
                }
                if (vertices[vtxID3].nrm[0] * vec3.x + vertices[vtxID3].nrm[1] * vec3.y + vertices[vtxID3].nrm[2] * vec3.z < 0)
                {
                    vertices[vtxID3].nrm[0] = -vertices[vtxID3].nrm[0];
                    vertices[vtxID3].nrm[1] = -vertices[vtxID3].nrm[1];
                    vertices[vtxID3].nrm[2] = -vertices[vtxID3].nrm[2];
                }
                // objID is the face's index among the kept faces, and mat is always 0.
                triangles[triangleCount] = new PackedTriangle((uint)vtxID1, (uint)vtxID2, (uint)vtxID3, 0, vec3, (uint)triangleCount);
                tempTriangles[triangleCount] = new TempTriangle(ref vertices[vtxID1], ref vertices[vtxID2], ref vertices[vtxID3], triangleCount);
                sceneBox.Add(ref vertices[vtxID1], ref vertices[vtxID2], ref vertices[vtxID3]);
                triangleCount++;
            }

            nodeCount = 1;
            nodeCapacity = System.Math.Max(triangleCount, 1);
            nodes = new TreeNode[nodeCapacity];
            nodes[0] = new TreeNode(axis: 3);
            nodes[0].trias = 0;
            nodes[0].triaCount = triangleCount;

            this.BuildTree(0, ref sceneBox, 0);
            // the indices in temporary triangle array now represent the original user indices, so assign them to the final tree as user data
            accelTriangles = new AccelTriangle[triangleCount];
            for (int i = 0; i < triangleCount; i++)
            {
                accelTriangles[i] = new AccelTriangle(ref vertices[triangles[tempTriangles[i].triaID].v1], ref vertices[triangles[tempTriangles[i].triaID].v2], ref vertices[triangles[tempTriangles[i].triaID].v3], (uint)tempTriangles[i].triaID, false, false);
            }
            tempTriangles = null;
            System.Array.Resize(ref nodes, nodeCount);
            nodeCapacity = nodeCount;
            // A single stack, matching the single thread index this build supports.
            stacks = new TreeStack[1];
            stacks[0] = new TreeStack(MaxTreeDepth + 32);
        }

        #endregion


        /// <summary>
        /// Closest-hit query. It clips the ray to sceneBox, walks the tree front to back with the
        /// thread's stack, and tests every triangle in each leaf it reaches. On a hit it fills its
        /// from the winning face: position, renormalized interpolated normal, interpolated texture
        /// coordinate, face normal, material and objID. It returns false and leaves its untouched
        /// when nothing is hit.
        /// </summary>
        public bool Intersection(Ray r, ref TriRayAccelerator.IntersectionResult its, int threadID)
        {

            // bring ray to float
            TriRayAccelerator.PackedRay ray = new TriRayAccelerator.PackedRay(r);

            // minDist and tnear form the current ray interval, with tnear as its far end. The box
            // test replaces them with the box's entry and exit distances.
            float minDist = 0;
            float tnear = 1e30f;

            // An empty scene keeps sceneBox inverted, so this test fails and the null arrays are
            // never read.
            if (!sceneBox.Intersection(ref ray, ref minDist, ref tnear))
            {
                return false;
            }

            // closest starts at 1e10 as the no-hit distance. closestID indexes triangles and comes
            // from the user value of the hit record.
            float u1 = 0, v1 = 0, closest = 1e10f;
            bool hasit = false;
            uint closestID = 0;
            // stTop 0 means the stack is empty. Pushes increment stTop first, so slot 0 is never
            // written.
            int stTop = 0;
            int[] nodeStack = this.stacks[threadID].NodeStack;
            float[] nearStack = this.stacks[threadID].NearStack;
            float[] farStack = this.stacks[threadID].FarStack;
            // stack init
            int ni = 0;

            // Each pass descends to a leaf, tests it, then pops a deferred subtree. The loop ends
            // when the stack is empty.
            while (true)
            {
                // Descends through inner nodes, narrowing [minDist, tnear] to the part of the ray
                // that lies within the chosen child.
                while (this.nodes[ni].axis != 3)
                {
                    // The interval is empty, so descent stops. The node is still an inner one, so
                    // the leaf test below is skipped and the stack is popped.
                    if (tnear < minDist) break;
                    int axis = this.nodes[ni].axis;
                    // dNear is where the ray leaves the near child's extent, and dFar is where it
                    // enters the far child's. Example along x: origin 0, invdir 1 and splitPlanes
                    // (4, 3) give near 0, dNear = 4 and dFar = 3.
                    float dNear = (this.nodes[ni].splitPlanes[ray.near[axis]] - ray.org[axis]) * ray.invdir[axis];
                    float dFar = (this.nodes[ni].splitPlanes[ray.near[axis] ^ 1] - ray.org[axis]) * ray.invdir[axis];
                    // The whole interval lies in the gap between the two children's extents, so
                    // neither child can hold a hit.
                    if (minDist > dNear && tnear < dFar) break;
                    // The interval ends before the far child begins, so only the near child is
                    // visited, with the far end pulled in to dNear.
                    if (tnear < dFar)
                    { // closer
                        tnear = (tnear <= dNear) ? tnear : dNear;
                        ni = this.nodes[ni].leftChild + ray.near[axis];
                    }
                    else if (minDist > dNear)
                    {
                        // farther
                        minDist = (minDist > dFar) ? minDist : dFar;
                        // The interval starts after the near child ends, so only the far child is
                        // visited, starting no earlier than dFar.
                        ni = this.nodes[ni].leftChild + (ray.near[axis] ^ 1);
                    }
                    else
                    {
                        // spanning
                        stTop++;
                        // Both children overlap the interval. The far child is pushed with
                        // [max(minDist, dFar), tnear], and the near child is entered now with its
                        // far end clipped to dNear, which yields front-to-back order.
                        nodeStack[stTop] = this.nodes[ni].leftChild + (ray.near[axis] ^ 1);
                        nearStack[stTop] = (minDist >= dFar) ? minDist : dFar;
                        farStack[stTop] = tnear;
                        tnear = (tnear < dNear) ? tnear : dNear;
                        ni = this.nodes[ni].leftChild + ray.near[axis];
                    }
                }

                // axis == 3 tells a real leaf apart from an inner node where descent stopped
                // early, since inner nodes still carry their range from before the split.
                if (this.nodes[ni].axis == 3 && this.nodes[ni].triaCount > 0)
                {
                    for (int i = 0; i < this.nodes[ni].triaCount; i++)
                    {
                        float cu1 = 0, cv1 = 0;
                        // Candidates up to 5e-5 beyond the current best are accepted, so that
                        // faces at nearly the same distance reach the tie rule below. testdist
                        // returns the candidate's own distance.
                        float testdist = closest + 5e-5f; // 5e-5f is the tolerance
                        uint userData = 0;
                        if (accelTriangles[this.nodes[ni].trias + i].Intersection(ref ray, ref cu1, ref cv1, ref testdist, ref userData))
                        {
                            // For a hit within Epsilon of the best, the best is kept when its face
                            // normal points against the ray (dot below 0) and the candidate's does
                            // not. Example: coincident faces with normals (0,0,1) and (0,0,-1),
                            // ray direction (0,0,-1): the first face faces the ray, so a later hit
                            // on the second is ignored.
                            if (hasit && Util.NearEqual(testdist, closest, Epsilon))
                            { // theoretically, this "bands" the nearly distances together
                                bool newpointdirsign = (this.triangles[(int)closestID].nrm_x * r.direction.x + this.triangles[(int)closestID].nrm_y * r.direction.y + this.triangles[(int)closestID].nrm_z * r.direction.z) < 0;
                                bool testdirsign = (this.triangles[(int)userData].nrm_x * r.direction.x + this.triangles[(int)userData].nrm_y * r.direction.y + this.triangles[(int)userData].nrm_z * r.direction.z) < 0;
                                if (newpointdirsign && !testdirsign) continue;
                            }
                            // Each test accepts only distances up to closest + 5e-5, so the
                            // running values settle on the nearest hit found, within that
                            // tolerance.
                            hasit = true;
                            u1 = cu1;
                            v1 = cv1;
                            closest = testdist;
                            closestID = userData;
                        }
                    }
                }

                // Resumes a deferred far child with the interval saved when it was pushed.
                if (stTop > 0)
                {
                    ni = nodeStack[stTop];
                    minDist = nearStack[stTop];
                    tnear = farStack[stTop];
                    stTop--;
                    continue;
                }
                break;
            }

            if (hasit)
            {
                // Steps back 5e-5 along the ray from the hit, so the reported position lies
                // slightly on the origin's side of the surface.
                closest -= 5e-5f;
                its.pos_x = ray.org[0] + ray.dir[0] * closest;
                its.pos_y = ray.org[1] + ray.dir[1] * closest;
                its.pos_z = ray.org[2] + ray.dir[2] * closest;
                // u1 weights the face's second vertex and v1 its third; for example, u1 = 0.25 and
                // v1 = 0.5 mix the three vertex values in the proportions 0.25, 0.25 and 0.5.
                uint v1id = this.triangles[(int)closestID].v1;
                uint v2id = this.triangles[(int)closestID].v2;
                uint v3id = this.triangles[(int)closestID].v3;
                // interpolate vertex normals
                its.nrm_x = this.vertices[(int)v1id].nrm[0] + (this.vertices[(int)v2id].nrm[0] - this.vertices[(int)v1id].nrm[0]) * u1 + (this.vertices[(int)v3id].nrm[0] - this.vertices[(int)v1id].nrm[0]) * v1;
                its.nrm_y = this.vertices[(int)v1id].nrm[1] + (this.vertices[(int)v2id].nrm[1] - this.vertices[(int)v1id].nrm[1]) * u1 + (this.vertices[(int)v3id].nrm[1] - this.vertices[(int)v1id].nrm[1]) * v1;
                its.nrm_z = this.vertices[(int)v1id].nrm[2] + (this.vertices[(int)v2id].nrm[2] - this.vertices[(int)v1id].nrm[2]) * u1 + (this.vertices[(int)v3id].nrm[2] - this.vertices[(int)v1id].nrm[2]) * v1;
                // The interpolated normal is renormalized, because blending unit vectors shortens
                // them.
                float inl = 1 / (float)System.Math.Sqrt(its.nrm_x * its.nrm_x + its.nrm_y * its.nrm_y + its.nrm_z * its.nrm_z);
                its.nrm_x *= inl;
                its.nrm_y *= inl;
                its.nrm_z *= inl;
                // interpolate vertex tex coords
                its.tex_x = this.vertices[(int)v1id].tex[0] + (this.vertices[(int)v2id].tex[0] - this.vertices[(int)v1id].tex[0]) * u1 + (this.vertices[(int)v3id].tex[0] - this.vertices[(int)v1id].tex[0]) * v1;
                its.tex_y = this.vertices[(int)v1id].tex[1] + (this.vertices[(int)v2id].tex[1] - this.vertices[(int)v1id].tex[1]) * u1 + (this.vertices[(int)v3id].tex[1] - this.vertices[(int)v1id].tex[1]) * v1;
                // remaining
                its.mat = (this.materials != null) ? this.materials[(int)this.triangles[(int)closestID].mat] : null;
                // The geometry normal is the face normal stored at compile time, as opposed to the
                // interpolated shading normal above.
                its.fnrm_x = this.triangles[(int)closestID].nrm_x;
                its.fnrm_y = this.triangles[(int)closestID].nrm_y;
                its.fnrm_z = this.triangles[(int)closestID].nrm_z;
                its.objID = this.triangles[(int)closestID].objID;
            }
            return hasit;
        }

        /// <summary>
        /// Occlusion query along a ray, limited to hits within maxDist. An opaque hit ends the
        /// query at once and returns that face's position in accelTriangles, which
        /// IntersectsTriangle accepts. A transparent hit scales shadowR, shadowG and shadowB by the
        /// face's transmission, and the walk continues. -1 means no opaque face was found, though
        /// the shadow values may have been reduced. tempColor is scratch space for texel lookups.
        /// </summary>
        public int Intersects(Ray r, float maxDist, ref double shadowR, ref double shadowG, ref double shadowB, Color4 tempColor, int threadID)
        {

            // bring ray to float
            TriRayAccelerator.PackedRay ray = new TriRayAccelerator.PackedRay(r);
            // abandon unvisible rays
            float minDist = 0;
            // The traversal interval starts at 1e10; triangle hits are limited separately by
            // maxDist, not by this interval.
            float tnear = 1e10f;
            if (!sceneBox.Intersection(ref ray, ref minDist, ref tnear))
            {
                return -1; // no shadow
            }

            int stTop = 0;
            int[] nodeStack = this.stacks[threadID].NodeStack;
            float[] nearStack = this.stacks[threadID].NearStack;
            float[] farStack = this.stacks[threadID].FarStack;
            int ni = 0;
            while (true)
            {
                // Same front-to-back descent as in Intersection.
                while (this.nodes[ni].axis != 3)
                {
                    if (tnear < minDist) break;
                    int axis = this.nodes[ni].axis;
                    float dNear = (this.nodes[ni].splitPlanes[ray.near[axis]] - ray.org[axis]) * ray.invdir[axis];
                    float dFar = (this.nodes[ni].splitPlanes[ray.near[axis] ^ 1] - ray.org[axis]) * ray.invdir[axis];
                    if (minDist > dNear && tnear < dFar) break;
                    if (tnear < dFar)
                    { // closer
                        tnear = (tnear < dNear) ? tnear : dNear;
                        ni = this.nodes[ni].leftChild + ray.near[axis];
                    }
                    else if (minDist > dNear)
                    { 	// farther
                        minDist = (minDist > dFar) ? minDist : dFar;
                        ni = this.nodes[ni].leftChild + (ray.near[axis] ^ 1);
                    }
                    else
                    {	// spanning
                        stTop++;
                        nodeStack[stTop] = this.nodes[ni].leftChild + (ray.near[axis] ^ 1);
                        nearStack[stTop] = (minDist > dFar) ? minDist : dFar;
                        farStack[stTop] = tnear;
                        tnear = (tnear < dNear) ? tnear : dNear;
                        ni = this.nodes[ni].leftChild + ray.near[axis];
                    }
                }

                if (this.nodes[ni].axis == 3 && this.nodes[ni].triaCount > 0)
                {
                    for (int i = 0; i < this.nodes[ni].triaCount; i++)
                    {
                        float ux = 0, vx = 0;
                        // Leaves are visited in traversal order, so the first opaque face found
                        // need not be the nearest. Each face lies in exactly one leaf, so a
                        // transparent face attenuates the shadow at most once per query.
                        if (accelTriangles[this.nodes[ni].trias + i].Intersects(ref ray, maxDist, ref ux, ref vx))
                        {

                            if (accelTriangles[this.nodes[ni].trias + i].transparent == 0)
                            {
                                // Returns the position in accelTriangles, not the index into
                                // triangles that user holds.
                                return this.nodes[ni].trias + i; // non transparent
                            }
                            // transparent
                            uint matID = accelTriangles[this.nodes[ni].trias + i].user;
                            // The material is reached through user, the face's index in triangles.
                            // This point is only reached for display-list builds, because the
                            // triangle-list build marks no face transparent.
                            IMaterial mat = this.materials[(int)this.triangles[(int)matID].mat];
                            // Starts from the material's base color; a base texture, if present,
                            // replaces or modulates it below.
                            double mar = mat.BaseColor.r, mag = mat.BaseColor.g, mab = mat.BaseColor.b, maa = mat.BaseColor.a;
                            if (mat.BaseTexture != null)
                            {
                                double tcu, tcv;
                                // Reflection-mapped textures are sampled by ray direction, with z
                                // and x mapped from [-1, 1] to [0, 1]; for example, direction z =
                                // 0.6 gives u = 0.8.
                                if (mat.ReflectionMap)
                                {
                                    tcu = r.direction.z / 2 + 0.5;
                                    tcv = r.direction.x / 2 + 0.5;
                                }
                                else
                                {
                                    // Otherwise the texture coordinate is interpolated at the hit,
                                    // with the same weights that Intersection uses.
                                    uint v1id = this.triangles[(int)matID].v1;
                                    uint v2id = this.triangles[(int)matID].v2;
                                    uint v3id = this.triangles[(int)matID].v3;

                                    tcu = this.vertices[(int)v1id].tex[0] + (this.vertices[(int)v2id].tex[0] - this.vertices[(int)v1id].tex[0]) * ux + (this.vertices[(int)v3id].tex[0] - this.vertices[(int)v1id].tex[0]) * vx;
                                    tcv = this.vertices[(int)v1id].tex[1] + (this.vertices[(int)v2id].tex[1] - this.vertices[(int)v1id].tex[1]) * ux + (this.vertices[(int)v3id].tex[1] - this.vertices[(int)v1id].tex[1]) * vx;
                                }
                                mat.BaseTexture.GetTexel(tcu, tcv, true, tempColor);
                                // Modulation blends the base color toward white by 1 - TextureMix
                                // and then multiplies it by the texel, while alpha comes from the
                                // texel alone. Example: base red 0.4, TextureMix 0.5 and texel red
                                // 0.8 give (0.2 + 0.5) × 0.8 = 0.56.
                                if (mat.TextureModulation)
                                {
                                    mar = (mar * (1 * mat.TextureMix) + (1 - mat.TextureMix)) * tempColor.r;
                                    mag = (mag * (1 * mat.TextureMix) + (1 - mat.TextureMix)) * tempColor.g;
                                    mab = (mab * (1 * mat.TextureMix) + (1 - mat.TextureMix)) * tempColor.b;
                                    maa = tempColor.a;
                                }
                                else
                                {
                                    mar = tempColor.r;
                                    mag = tempColor.g;
                                    mab = tempColor.b;
                                    maa = tempColor.a;
                                }
                                // needed for the non-totally (still) opaque materials
                            }
                            // Transmission is the missing alpha (1 - alpha) plus the material's
                            // Transparency. It is snapped to 1 above 0.99 and raised to 0 when
                            // negative.
                            double mattra = (1 - maa) + mat.Transparency;
                            if (mattra > 0.99) mattra = 1;
                            else if (mattra < 0.0) mattra = 0;
                            // pokles intenzity svetla - jej vyhasinanie
                            mar = mattra + mar * (1 - mattra);
                            mag = mattra + mag * (1 - mattra);
                            mab = mattra + mab * (1 - mattra);
                            // Each channel is first tinted toward the surface color by the opaque
                            // share, then the shadow is scaled by transmission times that tint.
                            // Example: mattra 0.5 and red 0.2 give 0.5 + 0.1 = 0.6, so shadowR is
                            // multiplied by 0.3; at mattra 1 the shadow is unchanged.
                            shadowR = shadowR * mattra * mar;
                            shadowG = shadowG * mattra * mag;
                            shadowB = shadowB * mattra * mab;
                        }
                    }
                }

                if (stTop > 0)
                {
                    ni = nodeStack[stTop];
                    minDist = nearStack[stTop];
                    tnear = farStack[stTop];
                    stTop--;
                    continue;
                }
                break;
            }
            // no triangle intersected
            return -1;
        }


        /// <summary>
        /// Reports whether the ray hits any triangle ahead of its origin, ignoring transparency and
        /// stopping at the first hit found.
        /// </summary>
        public bool Intersects(Ray r, int threadID)
        {

            // bring ray to float
            TriRayAccelerator.PackedRay ray = new TriRayAccelerator.PackedRay(r);
            // abandon unvisible rays
            float minDist = 0;
            float tnear = 1e10f;
            if (!sceneBox.Intersection(ref ray, ref minDist, ref tnear))
            {
                return false; // no shadow
            }
            int stTop = 0;
            int[] nodeStack = this.stacks[threadID].NodeStack;
            float[] nearStack = this.stacks[threadID].NearStack;
            float[] farStack = this.stacks[threadID].FarStack;
            int ni = 0;
            while (true)
            {
                while (this.nodes[ni].axis != 3)
                {
                    if (tnear < minDist) break;
                    int axis = this.nodes[ni].axis;
                    float dNear = (this.nodes[ni].splitPlanes[ray.near[axis]] - ray.org[axis]) * ray.invdir[axis];
                    float dFar = (this.nodes[ni].splitPlanes[ray.near[axis] ^ 1] - ray.org[axis]) * ray.invdir[axis];
                    if (minDist > dNear && tnear < dFar) break;
                    if (tnear < dFar)
                    { // closer
                        tnear = (tnear < dNear) ? tnear : dNear;
                        ni = this.nodes[ni].leftChild + ray.near[axis];
                    }
                    else if (minDist > dNear)
                    { 	// farther
                        minDist = (minDist > dFar) ? minDist : dFar;
                        ni = this.nodes[ni].leftChild + (ray.near[axis] ^ 1);
                    }
                    else
                    {	// spanning
                        stTop++;
                        nodeStack[stTop] = this.nodes[ni].leftChild + (ray.near[axis] ^ 1);
                        nearStack[stTop] = (minDist > dFar) ? minDist : dFar;
                        farStack[stTop] = tnear;
                        tnear = (tnear < dNear) ? tnear : dNear;
                        ni = this.nodes[ni].leftChild + ray.near[axis];
                    }
                }

                if (this.nodes[ni].axis == 3 && this.nodes[ni].triaCount > 0)
                {
                    for (int i = 0; i < this.nodes[ni].triaCount; i++)
                    {
                        float ux = 0, vx = 0;
                        // 1e30 removes the distance cap, so any face along the ray ahead of the
                        // origin counts.
                        if (accelTriangles[this.nodes[ni].trias + i].Intersects(ref ray, 1e30f, ref ux, ref vx))
                        {
                            return true;
                        }
                    }
                }

                if (stTop > 0)
                {
                    ni = nodeStack[stTop];
                    minDist = nearStack[stTop];
                    tnear = farStack[stTop];
                    stTop--;
                    continue;
                }
                break;
            }

            // no triangle intersected
            return false;
        }


        /// <summary>
        /// Tests one face by its position in accelTriangles, such as the index returned by the
        /// shadow query, using the any-hit rules and the limit maxDist.
        /// </summary>
        public bool IntersectsTriangle(Ray r, float maxDist, int ID)
        {
            // bring ray to float
            TriRayAccelerator.PackedRay ray = new TriRayAccelerator.PackedRay(r);
            float temp1 = 0.0f, temp2 = 0.0f;
            return accelTriangles[ID].Intersects(ref ray, maxDist, ref temp1, ref temp2);
        }


        /// <summary>
        /// Disposes the cloned materials through SceneManager and drops the compiled arrays and
        /// counts. Both Compile overloads call it before rebuilding.
        /// </summary>
        public void Clear()
        {
            if (materials != null)
            {
                foreach (IMaterial mat in this.materials)
                {
                    SceneManager.DisposeMaterial(mat);
                }
                this.materials.Clear();
            }
            materials = null;
            vertices = null;
            triangles = null;
            nodes = null;
            triangleCount = 0;
            vertexCount = 0;
            nodeCount = 0;
            nodeCapacity = 0;
        }

        /// <summary>
        /// Splits one leaf at the midpoint of its box's widest axis and recurses. The leaf's range
        /// in tempTriangles is partitioned in place by triangle center, and centers below the split
        /// go left. A side gets a node only if it is nonempty. The split planes record the actual
        /// extents of each side's faces, and each child box is narrowed to those extents where they
        /// are tighter than the midpoint.
        /// </summary>
        private void BuildTree(int nodeIndex, ref PackedBBox nodeBBoxDimensions, int depth)
        {
            // Recursion stops at depth MaxTreeDepth or when a node has at most MinLeafTriangles
            // faces. A split that sends every face to one side still recurses with a halved box,
            // so faces that never separate end only at the depth limit.
            if (depth == MaxTreeDepth) return;
            if (nodes[nodeIndex].triaCount <= MinLeafTriangles) return;
            int axis = nodeBBoxDimensions.LargestAxis();
            float split = nodeBBoxDimensions.Center(axis);
            PackedBBox leftBbox = new PackedBBox(ref nodeBBoxDimensions);
            PackedBBox rightBbox = new PackedBBox(ref nodeBBoxDimensions);
            leftBbox.vmax[axis] = split;
            rightBbox.vmin[axis] = split;
            // splitLeft starts at the left box's lower bound and grows to the largest vmax among
            // faces sent left. splitRight starts at the upper bound and shrinks to the smallest
            // vmin among faces sent right. Faces straddling the split make these two extents
            // overlap.
            float splitLeft = leftBbox.vmin[axis];
            float splitRight = rightBbox.vmax[axis];
            int leftIdx = 0, rightIdx = 0;
            int i = nodes[nodeIndex].trias;
            int j = nodes[nodeIndex].trias + (nodes[nodeIndex].triaCount - 1);
            // Two-pointer partition: i passes faces already on the left, j passes faces already on
            // the right, and a misplaced pair is swapped. Example with split 4: centers [5, 1, 7,
            // 2] become [2, 1, 7, 5], giving leftIdx 2 and rightIdx 2, which always sum to
            // triaCount.
            while (i <= j)
            {
                while ((i <= j) && (tempTriangles[i].center[axis] < split))
                {
                    float vmax = tempTriangles[i].vmax[axis];
                    if (vmax > splitLeft) splitLeft = vmax;
                    i++;
                    leftIdx++;
                }
                while ((i <= j) && (tempTriangles[j].center[axis] >= split))
                {
                    float vmin = tempTriangles[j].vmin[axis];
                    if (vmin < splitRight) splitRight = vmin;
                    j--;
                    rightIdx++;
                }
                if (i < j)
                {
                    TempTriangle temp = tempTriangles[i];
                    tempTriangles[i] = tempTriangles[j];
                    tempTriangles[j] = temp;
                }
            }
            int indexOfLeftChild = 0;
            // Children are allocated back to back, left then right, with no recursion in between,
            // so the right child always sits at leftChild + 1.
            if (leftIdx > 0)
            {
                indexOfLeftChild = this.AddNode();
                this.nodes[indexOfLeftChild].axis = 3;
                this.nodes[indexOfLeftChild].triaCount = leftIdx;
                this.nodes[indexOfLeftChild].trias = this.nodes[nodeIndex].trias;
            }
            else if (leftIdx == 0)
            {
                // An empty left side gets a plane 1000 units below the node's box and no node, so
                // traversal within the box does not choose it.
                splitLeft = nodeBBoxDimensions.vmin[axis] - 1000.0f;
            }
            // The left box shrinks to its faces' extent when that extent ends below the midpoint.
            if (splitLeft < leftBbox.vmax[axis]) leftBbox.vmax[axis] = splitLeft;
            if (rightIdx > 0)
            {
                int rightChild = this.AddNode();
                this.nodes[rightChild].axis = 3;
                this.nodes[rightChild].triaCount = rightIdx;
                this.nodes[rightChild].trias = this.nodes[nodeIndex].trias + leftIdx;
                // With no left node, leftChild is set one below the right node, so leftChild + 1
                // still reaches it.
                if (leftIdx == 0) indexOfLeftChild = rightChild - 1;
            }
            else if (rightIdx == 0)
            {
                // An empty right side gets a plane 1000 units above the node's box, mirroring the
                // left case.
                splitRight = nodeBBoxDimensions.vmax[axis] + 1000.0f;
            }
            if (splitRight > rightBbox.vmin[axis]) rightBbox.vmin[axis] = splitRight;
            // The node turns from a leaf into an inner node; its trias and triaCount stay as they
            // were and are ignored from now on.
            this.nodes[nodeIndex].axis = axis;
            this.nodes[nodeIndex].leftChild = indexOfLeftChild;
            this.nodes[nodeIndex].splitPlanes[0] = splitLeft;
            this.nodes[nodeIndex].splitPlanes[1] = splitRight;
            // The node held more than MinLeafTriangles faces, so at least one side is nonempty and
            // at least one recursive call runs.
            if (leftIdx != 0) this.BuildTree(indexOfLeftChild, ref leftBbox, depth + 1);
            if (rightIdx != 0) this.BuildTree(indexOfLeftChild + 1, ref rightBbox, depth + 1);
        }

        /// <summary>
        /// Appends a fresh leaf and returns its index, growing the array by a quarter of its
        /// capacity (at least 1) when it is full; for example, capacity 8 becomes 10. Resizing
        /// replaces the nodes array, so callers index it again after each call instead of holding
        /// on to elements.
        /// </summary>
        private int AddNode()
        {
            if (this.nodeCount >= this.nodeCapacity)
            {
                this.nodeCapacity += System.Math.Max(this.nodeCapacity >> 2, 1);
                System.Array.Resize(ref this.nodes, this.nodeCapacity);
            }
            this.nodes[this.nodeCount] = new TreeNode(axis: 3);
            this.nodeCount++;
            return this.nodeCount - 1;

        }
    }
}
