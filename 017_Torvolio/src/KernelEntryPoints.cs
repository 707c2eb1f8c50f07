/*
 * Every operation reaches its KernelSolid through a pointer-sized GC handle: NewHandle pins
 * nothing but keeps the solid alive, Get resolves and checks the handle on every call, and Dispose
 * frees it, so no call may use a handle after Dispose. Most entry points only forward to the
 * solid, but three groups convert data. Construct and ConstructEx multiply incoming coordinates by
 * KernelScale. GetBounds and GetGeometry divide outgoing coordinates by it, and GetGeometry also
 * reverses each loop and negates its normals. Rotate and Transform turn the caller's rotation
 * angles or Matrix4 into a 3×3 linear part plus translation before handing them to the kernel.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyOpenSolid;

/// <summary>
/// Entry points of the solid kernel behind Adapter. A solid handle (int*) stands for a
/// KernelSolid held by a GC handle. Lengths arrive already scaled to kernel units by Adapter,
/// except for Construct/ConstructEx, which scale their polygons here; GetBounds and GetGeometry
/// hand their results back in the caller's units.
/// </summary>
internal static unsafe class KernelEntryPoints
{
    /// <summary>
    /// Kernel units per caller unit (Adapter.facIn).
    /// </summary>
    private const double KernelScale = 10.0;

    /// <summary>
    /// Resolves a handle, throwing ArgumentNullException for a null pointer and ArgumentException
    /// when the handle's target is not a KernelSolid, so a wrong handle fails here before any solid
    /// is changed.
    /// </summary>
    private static KernelSolid Get(int* solid)
    {
        if (solid == null)
        {
            throw new ArgumentNullException("solid");
        }
        KernelSolid result = GCHandle.FromIntPtr(new IntPtr((void*)solid)).Target as KernelSolid;
        if (result == null)
        {
            throw new ArgumentException("not a kernel solid");
        }
        return result;
    }

    private static int* NewHandle(KernelSolid solid)
    {
        // A normal GCHandle keeps the solid reachable until Dispose frees it; the returned pointer
        // is the handle value itself, not the address of the solid's data.
        return (int*)GCHandle.ToIntPtr(GCHandle.Alloc(solid)).ToPointer();
    }

    internal static int* Solid()
    {
        return NewHandle(new KernelSolid());
    }

    internal static int* Copy(int* solid)
    {
        // The copy gets its own handle, which the caller must dispose independently of the source.
        return NewHandle(Get(solid).Copy());
    }

    internal static void Clear(int* solid)
    {
        Get(solid).Clear();
    }

    internal static void Dispose(int* solid)
    {
        // Resolving first makes a null or foreign handle throw instead of being freed; once freed,
        // the same pointer must not be passed again.
        Get(solid);
        GCHandle.FromIntPtr(new IntPtr((void*)solid)).Free();
    }

    internal static void Box(int* solid, double dx, double dy, double dz, int topSf, int bottomSf, int lateralSf)
    {
        Get(solid).Box(dx, dy, dz, topSf, bottomSf, lateralSf);
    }

    internal static void Sphere(int* solid, double radius, int verticalSegments, int horizontalSegments, int sf)
    {
        Get(solid).Sphere(radius, verticalSegments, horizontalSegments, sf);
    }

    internal static void Cylinder(int* solid, double radius, double height, int segments, int topSf, int bottomSf, int lateralSf)
    {
        // A cylinder is a frustrum whose bottom and top radii are equal.
        Get(solid).Frustrum(radius, radius, height, segments, topSf, bottomSf, lateralSf);
    }

    internal static void Torus(int* solid, double radius1, double radius2, int segmentsRadius1, int segmentsRadius2, int sf)
    {
        Get(solid).Torus(radius1, radius2, segmentsRadius1, segmentsRadius2, sf);
    }

    internal static void Frustrum(int* solid, double bottomRadius, double topRadius, double height, int segments, int topSf, int bottomSf, int lateralSf)
    {
        Get(solid).Frustrum(bottomRadius, topRadius, height, segments, topSf, bottomSf, lateralSf);
    }

    private static List<KernelVertex> ToLoop(Poly3 polygon, double scale)
    {
        // Each coordinate is multiplied by scale. Sweeps pass 1.0 because their input is already
        // in kernel units, while Construct passes KernelScale, e.g. (0.5, 2, 0) becomes (5, 20,
        // 0).
        List<KernelVertex> loop = new List<KernelVertex>(polygon.PointCount);
        foreach (Vector3 point in polygon.Points)
        {
            loop.Add(new KernelVertex(point.x * scale, point.y * scale, point.z * scale));
        }
        return loop;
    }

    internal static void SweepSimple(int* solid, Poly3 basePolygon, Vector3 sweepVector, int topSf, int bottomSf, int lateralSf)
    {
        Get(solid).Sweep(ToLoop(basePolygon, 1.0), sweepVector.x, sweepVector.y, sweepVector.z, topSf, bottomSf, lateralSf);
    }

    /// <summary>
    /// The outline is swept, then the swept holes are cut out of it; the holes are made a little
    /// longer at both ends so that they cut cleanly through both caps.
    /// </summary>
    internal static void SweepComplex(int* solid, Poly3Ex basePolygon, Vector3 sweepVector, int topSf, int bottomSf, int lateralSf)
    {
        KernelSolid target = Get(solid);
        // Clearing first makes the result only the new sweep; with no contours the solid is left
        // empty.
        target.Clear();
        if (basePolygon.ContourCount == 0)
        {
            return;
        }
        target.Sweep(ToLoop(basePolygon.Contours[0], 1.0), sweepVector.x, sweepVector.y, sweepVector.z, topSf, bottomSf, lateralSf);
        double length = sweepVector.Length;
        // A zero-length sweep vector skips the hole cutting, so only the outline sweep remains.
        if (length <= 0.0)
        {
            return;
        }
        // Each end is extended by 1% of the sweep vector. For a sweep of (0, 0, 50) the hole loop
        // is moved back by 0.5 and swept 51, spanning from -0.5 to 50.5 relative to the base
        // plane.
        double ex = sweepVector.x * 0.01, ey = sweepVector.y * 0.01, ez = sweepVector.z * 0.01;
        for (int i = 1; i < basePolygon.ContourCount; i++)
        {
            List<KernelVertex> hole = ToLoop(basePolygon.Contours[i], 1.0);
            foreach (KernelVertex vertex in hole)
            {
                vertex.x -= ex;
                vertex.y -= ey;
                vertex.z -= ez;
            }
            KernelSolid holeSolid = new KernelSolid();
            // All faces of the hole solid, caps included, get lateralSf.
            holeSolid.Sweep(hole, sweepVector.x + 2.0 * ex, sweepVector.y + 2.0 * ey, sweepVector.z + 2.0 * ez, lateralSf, lateralSf, lateralSf);
            target.Difference(holeSolid);
        }
    }

    internal static void SweepRotational(int* solid, Poly3 polygon, int nFaces, int matSf)
    {
        Get(solid).Rotational(ToLoop(polygon, 1.0), nFaces, matSf);
    }

    /// <summary>
    /// The plane is n·p + D = 0 (D in kernel units); above is the side n points to.
    /// </summary>
    internal static void Split(int* solid, Plane plane, int* solidAbove, int* solidBelow, int sectionSf)
    {
        Vector3 normal = plane.Normal;
        // All three handles are resolved before the kernel call, so a bad output handle throws
        // before the source is split; D is passed unscaled.
        Get(solid).Split(normal.x, normal.y, normal.z, plane.D, Get(solidAbove), Get(solidBelow), sectionSf);
    }

    internal static void Construct(int* solid, Poly3List polygons, int areaSf)
    {
        // One surface number for every polygon.
        Construct(solid, polygons, null, areaSf);
    }

    internal static void Construct(int* solid, Poly3List polygons, int[] areaSfs)
    {
        // One surface number per polygon, indexed like polygons; entries at null polygons are
        // never read.
        Construct(solid, polygons, areaSfs, 0);
    }

    private static void Construct(int* solid, Poly3List polygons, int[] areaSfs, int areaSf)
    {
        KernelSolid target = Get(solid);
        // Clearing makes the polygons replace any earlier geometry instead of adding to it.
        target.Clear();
        for (int i = 0; i < polygons.Count; i++)
        {
            if (polygons[i] != null)
            {
                target.AddLoop(ToLoop(polygons[i], KernelScale), areaSfs != null ? areaSfs[i] : areaSf);
            }
        }
        // Faces given in the kernel's own convention (wound clockwise seen from outside, as GetGeometry hands
        // them back) are turned outward, as the kernel's primitives turn theirs.
        target.Orient();
    }

    /// <summary>
    /// Like Construct, keeping the normals and texture coordinates of the vertices.
    /// </summary>
    internal static void ConstructEx(int* solid, VertexPoly3List polygons, int areaSf)
    {
        ConstructEx(solid, polygons, null, areaSf);
    }

    internal static void ConstructEx(int* solid, VertexPoly3List polygons, int[] areaSfs)
    {
        ConstructEx(solid, polygons, areaSfs, 0);
    }

    private static void ConstructEx(int* solid, VertexPoly3List polygons, int[] areaSfs, int areaSf)
    {
        KernelSolid target = Get(solid);
        target.Clear();
        for (int i = 0; i < polygons.Count; i++)
        {
            VertexPoly3 polygon = polygons[i];
            if (polygon == null)
            {
                continue;
            }
            List<KernelVertex> loop = new List<KernelVertex>(polygon.PointCount);
            foreach (Vertex3 point in polygon.Points)
            {
                // Positions are scaled to kernel units; normals are directions and texture
                // coordinates are parameters, so both are copied unscaled, and a vertex without
                // them keeps the KernelVertex defaults.
                KernelVertex vertex = new KernelVertex(point.x * KernelScale, point.y * KernelScale, point.z * KernelScale);
                if (point.Normal != null)
                {
                    vertex.nx = point.Normal.x;
                    vertex.ny = point.Normal.y;
                    vertex.nz = point.Normal.z;
                }
                if (point.TextureCoordinate != null)
                {
                    vertex.u = point.TextureCoordinate.x;
                    vertex.v = point.TextureCoordinate.y;
                }
                loop.Add(vertex);
            }
            // Unlike Construct, no Orient call follows, so faces keep the winding they arrive
            // with.
            KernelPolygon.Add(target.Polygons, loop, areaSfs != null ? areaSfs[i] : areaSf, true);
        }
    }

    internal static void Union(int* solidOperand1, int* solidOperand2)
    {
        Get(solidOperand1).Union(Get(solidOperand2));
    }

    internal static void Intersection(int* solidOperand1, int* solidOperand2)
    {
        Get(solidOperand1).Intersection(Get(solidOperand2));
    }

    internal static void Difference(int* solidOperand1, int* solidOperand2)
    {
        Get(solidOperand1).Difference(Get(solidOperand2));
    }

    internal static void Merge(int* solidOperand1, int* solidOperand2)
    {
        Get(solidOperand1).Merge(Get(solidOperand2));
    }

    internal static void Optimize(int* solid)
    {
        Get(solid).Optimize();
    }

    /// <summary>
    /// Turns the solid about the x axis, then the y axis, then the z axis (angles in radians), in
    /// the sense of the math library's rotations (Matrix4.RotationX/Y/Z).
    /// </summary>
    internal static void Rotate(int* solid, double rotationX, double rotationY, double rotationZ)
    {
        // Negating the sine gives each matrix as the transpose of the usual column-vector
        // rotation; for rotationX = π/2, rx maps (0, 1, 0) to (0, 0, -1).
        double cx = Math.Cos(rotationX), sx = -Math.Sin(rotationX);
        double cy = Math.Cos(rotationY), sy = -Math.Sin(rotationY);
        double cz = Math.Cos(rotationZ), sz = -Math.Sin(rotationZ);
        double[,] rx = { { 1, 0, 0 }, { 0, cx, -sx }, { 0, sx, cx } };
        double[,] ry = { { cy, 0, sy }, { 0, 1, 0 }, { -sy, 0, cy } };
        double[,] rz = { { cz, -sz, 0 }, { sz, cz, 0 }, { 0, 0, 1 } };
        // In rz·(ry·rx) applied to column vectors rx acts first, then ry, then rz; the translation
        // is zero, so the turn is about the kernel origin.
        Get(solid).Transform(Multiply(rz, Multiply(ry, rx)), 0.0, 0.0, 0.0);
    }

    private static double[,] Multiply(double[,] a, double[,] b)
    {
        double[,] r = new double[3, 3];
        for (int i = 0; i < 3; i++)
        {
            for (int j = 0; j < 3; j++)
            {
                // Plain 3×3 product, r = a·b.
                r[i, j] = a[i, 0] * b[0, j] + a[i, 1] * b[1, j] + a[i, 2] * b[2, j];
            }
        }
        return r;
    }

    internal static void Scale(int* solid, double scaleFactor)
    {
        // A uniform scale about the kernel origin, with zero translation.
        Get(solid).Transform(new double[,] { { scaleFactor, 0, 0 }, { 0, scaleFactor, 0 }, { 0, 0, scaleFactor } }, 0.0, 0.0, 0.0);
    }

    internal static void Translate(int* solid, double translationX, double translationY, double translationZ)
    {
        Get(solid).Translate(translationX, translationY, translationZ);
    }

    /// <summary>
    /// Applies the matrix the way the math library maps points (translation in kernel units).
    /// </summary>
    internal static void Transform(int* solid, Matrix4 matrix)
    {
        KernelSolid target = Get(solid);
        // The linear part is recovered from the images of the origin and the three unit points.
        // Column j of l is the image of axis j minus the image of the origin, and the origin's
        // image is the translation. A pure move by (3, 0, 0) maps (1, 0, 0) to (4, 0, 0), giving l
        // as the identity and translation (3, 0, 0).
        Vector3 origin = matrix.MultPoint(0.0, 0.0, 0.0);
        Vector3 ex = matrix.MultPoint(1.0, 0.0, 0.0);
        Vector3 ey = matrix.MultPoint(0.0, 1.0, 0.0);
        Vector3 ez = matrix.MultPoint(0.0, 0.0, 1.0);
        double[,] l =
        {
            { ex.x - origin.x, ey.x - origin.x, ez.x - origin.x },
            { ex.y - origin.y, ey.y - origin.y, ez.y - origin.y },
            { ex.z - origin.z, ey.z - origin.z, ez.z - origin.z }
        };
        target.Transform(l, origin.x, origin.y, origin.z);
    }

    internal static void Revert(int* solid)
    {
        Get(solid).Revert();
    }

    internal static void GetBounds(int* solid, Vector3 min, Vector3 max)
    {
        double minX, minY, minZ, maxX, maxY, maxZ;
        Get(solid).GetBounds(out minX, out minY, out minZ, out maxX, out maxY, out maxZ);
        // Kernel lengths are divided back to caller units, e.g. a kernel maximum x of 25 becomes
        // 2.5.
        min.SetValues(minX / KernelScale, minY / KernelScale, minZ / KernelScale);
        max.SetValues(maxX / KernelScale, maxY / KernelScale, maxZ / KernelScale);
    }

    /// <summary>
    /// One face per face of the solid (its pieces joined where they make one outline), its outline
    /// the first loop and its holes the others, wound clockwise seen from outside with the normals
    /// pointing into the solid (the kernel's face convention); texture coordinates are the
    /// coordinates in the axis plane the face is most parallel to.
    /// </summary>
    internal static void GetGeometry(int* solid, ref Face[] faces)
    {
        // Each entry pairs a kernel polygon, which supplies the plane and surface number, with its
        // loops, the first being the outline.
        List<KeyValuePair<KernelPolygon, List<List<KernelVertex>>>> whole = Get(solid).Faces();
        faces = new Face[whole.Count];
        for (int i = 0; i < faces.Length; i++)
        {
            KernelPolygon polygon = whole[i].Key;
            faces[i].loops = new Loop[whole[i].Value.Count];
            for (int l = 0; l < faces[i].loops.Length; l++)
            {
                List<KernelVertex> loop = whole[i].Value[l];
                int count = loop.Count;
                Vertex[] vertices = new Vertex[count];
                // The dominant component of the face normal chooses the projection plane for
                // generated texture coordinates.
                double ax = Math.Abs(polygon.Plane.nx), ay = Math.Abs(polygon.Plane.ny), az = Math.Abs(polygon.Plane.nz);
                for (int k = 0; k < count; k++)
                {
                    // Reading the loop from its end reverses the kernel's winding, and the normals
                    // below are negated to match it.
                    KernelVertex vertex = loop[count - 1 - k];
                    vertices[k].x = vertex.x / KernelScale;
                    vertices[k].y = vertex.y / KernelScale;
                    vertices[k].z = vertex.z / KernelScale;
                    vertices[k].nx = -vertex.nx;
                    vertices[k].ny = -vertex.ny;
                    vertices[k].nz = -vertex.nz;
                    // Stored texture coordinates of exactly (0, 0) count as absent, so such a
                    // vertex gets projected coordinates instead.
                    if (vertex.u != 0.0 || vertex.v != 0.0)
                    {
                        vertices[k].u = vertex.u;
                        vertices[k].v = vertex.v;
                    }
                    else if (az >= ax && az >= ay)
                    {
                        // Projected coordinates use the already rescaled caller-unit positions.
                        vertices[k].u = vertices[k].x;
                        vertices[k].v = vertices[k].y;
                    }
                    else if (ay >= ax)
                    {
                        vertices[k].u = vertices[k].x;
                        vertices[k].v = vertices[k].z;
                    }
                    else
                    {
                        vertices[k].u = vertices[k].y;
                        vertices[k].v = vertices[k].z;
                    }
                }
                faces[i].loops[l].vertices = vertices;
            }
            faces[i].SurfaceNb = polygon.SurfaceNb;
        }
    }

    internal static double Volume(int* solid)
    {
        // The volume is returned signed, not made absolute.
        return Get(solid).SignedVolume();
    }

    internal static double Area(int* solid)
    {
        return Get(solid).Area();
    }

    internal static bool IsEmpty(int* solid)
    {
        return Get(solid).IsEmpty;
    }

    internal static bool IntegrityTest(int* solid)
    {
        return Get(solid).IntegrityTest();
    }

    internal static int GetSurfaceNb(int* solid)
    {
        return Get(solid).GetSurfaceNb();
    }

    internal static void SetSurfaceNb(int* solid, int surfaceNb)
    {
        Get(solid).SetSurfaceNb(surfaceNb);
    }

    /// <summary>
    /// Orders vectors by x, then y, then z.
    /// </summary>
    internal static int CompareVectors(Vector3 a, Vector3 b)
    {
        // Lexicographic order by x, then y, then z, e.g. (1, 5, 0) sorts before (2, 0, 0);
        // double.CompareTo places NaN before every number.
        int result = a.x.CompareTo(b.x);
        if (result == 0)
        {
            result = a.y.CompareTo(b.y);
        }
        if (result == 0)
        {
            result = a.z.CompareTo(b.z);
        }
        return result;
    }
}
