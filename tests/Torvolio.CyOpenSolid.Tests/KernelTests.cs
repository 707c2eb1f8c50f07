/*
 * Exercises the solid kernel through Adapter on raw solid handles: boxes, a boolean difference,
 * sweeps of outlines with and without a hole and a faceted cylinder, checked by volume, area,
 * bounds and face geometry.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyOpenSolid;
using Xunit;

public class KernelTests
{
    /// <summary>
    /// sf is passed three times to SolidBox, and the difference test finds the tool's faces again
    /// by this number as SurfaceNb.
    /// </summary>
    static IntPtr Box(double x, double y, double z, double dx, double dy, double dz, int sf = 0)
    {
        IntPtr s = Adapter.CreateSolid();
        Adapter.SolidBox(s, new Vector3(x, y, z), sf, sf, sf);
        Adapter.Translate(s, dx, dy, dz);
        return s;
    }

    [Fact]
    public void DifferenceThroughTheMiddleLeavesAHoleWithCutFacesOfTheToolMaterial()
    {
        // a is 3 × 3 × 1; b, 1 × 1 × 3 moved to (1, 1, -1), passes right through it, so 9 - 1 = 8
        // remains, with top and bottom 2 × 8, outer sides 4 × 3 and hole walls 4 × 1.
        IntPtr a = Box(3, 3, 1, 0, 0, 0, 1);
        IntPtr b = Box(1, 1, 3, 1, 1, -1, 7);
        Adapter.Difference(a, b);
        Assert.Equal(8.0, Adapter.Volume(a), 6);
        Assert.Equal(2 * 8 + 4 * 3 + 4 * 1, Adapter.Area(a), 6);
        Face[] faces = Adapter.GetGeometry(a);
        double toolArea = 0;
        foreach (Face f in faces)
        {
            // Kernel faces are wound clockwise seen from outside, with inward normals.
            Vertex[] v = f.loops[0].vertices;
            Vector3 n = (new Vector3(v[1].x, v[1].y, v[1].z) - new Vector3(v[0].x, v[0].y, v[0].z)).CrossProduct(new Vector3(v[2].x, v[2].y, v[2].z) - new Vector3(v[1].x, v[1].y, v[1].z));
            Assert.True(n.DotProduct(new Vector3(v[0].nx, v[0].ny, v[0].nz)) > 0);
            if (f.SurfaceNb == 7) toolArea += PolyArea(v);
        }
        Assert.Equal(4.0, toolArea, 6);
    }

    /// <summary>
    /// Half the length of the summed cross products of successive vertices gives a planar polygon's
    /// area whatever its winding.
    /// </summary>
    static double PolyArea(Vertex[] v)
    {
        Vector3 s = new Vector3();
        for (int i = 0; i < v.Length; i++)
        {
            Vertex a = v[i], b = v[(i + 1) % v.Length];
            s = s + new Vector3(a.x, a.y, a.z).CrossProduct(new Vector3(b.x, b.y, b.z));
        }
        return s.Length / 2;
    }

    [Fact]
    public void SweepOfAConcaveOutlineWithAHole()
    {
        Poly3 l = new Poly3();
        l.Closed = true;
        foreach (double[] p in new[] { new[] { 0.0, 0 }, new[] { 3.0, 0 }, new[] { 3.0, 1 }, new[] { 1.0, 1 }, new[] { 1.0, 3 }, new[] { 0.0, 3 } })
            l.Points.Add(new Vector3(p[0], p[1], 0));
        IntPtr s = Adapter.CreateSolid();
        // The L outline has area 3 + 2 = 5, swept 2 along z for 10.
        Adapter.SolidSweep(s, l, new Vector3(0, 0, 2), 0, 0, 0);
        Assert.Equal(10.0, Adapter.Volume(s), 6);
        Assert.True(Adapter.IntegrityTest(s));

        Poly3 hole = new Poly3();
        hole.Closed = true;
        foreach (double[] p in new[] { new[] { 1.0, 1 }, new[] { 1.0, 2 }, new[] { 2.0, 2 }, new[] { 2.0, 1 } })
            hole.Points.Add(new Vector3(p[0], p[1], 0));
        Poly3 outer = new Poly3();
        outer.Closed = true;
        foreach (double[] p in new[] { new[] { 0.0, 0 }, new[] { 3.0, 0 }, new[] { 3.0, 3 }, new[] { 0.0, 3 } })
            outer.Points.Add(new Vector3(p[0], p[1], 0));
        Poly3Ex ring = new Poly3Ex(outer);
        ring.AddHole(hole);
        // The test expects 8, the 3 × 3 ring less its 1 × 1 hole, not 10 + 8, so this sweep
        // replaces the body of s.
        Adapter.SolidSweep(s, ring, new Vector3(0, 0, 1), 0, 0, 0);
        Assert.Equal(8.0, Adapter.Volume(s), 6);
    }

    [Fact]
    public void CylinderVolumeApproachesTheCircleAndTransformMovesIt()
    {
        IntPtr c = Adapter.CreateSolid();
        Adapter.SolidCylinder(c, 1.0, 2.0, 64, 0, 0, 0);
        // A 64-sided prism of radius 1 has base area 64/2 × sin(2π/64) and height 2; moving it by
        // 5 puts its min x at 4.
        Assert.Equal(64 / 2.0 * Math.Sin(2 * Math.PI / 64) * 2.0, Adapter.Volume(c), 6);
        Adapter.Transform(c, Matrix4.Translation(5, 0, 0));
        Vector3 min = new Vector3(), max = new Vector3();
        Adapter.GetBounds(c, min, max);
        Assert.Equal(4.0, min.x, 6);
        Assert.Equal(2.0, max.z, 6);
    }
}
