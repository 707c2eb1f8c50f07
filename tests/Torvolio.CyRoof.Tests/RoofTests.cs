/*
 * Exercises the roof generator on a 10 by 6 rectangle of walls. Rectangle builds one section per
 * wall, each with a single crease. ComputeRoof has to succeed before surfaces, polygons or bounds
 * are read, and Count tallies a surface's corners by edge type. Further tests cover offset layers,
 * pruning of polygon points and a sampled spline.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Xunit;

public class RoofTests
{
    // 10 x 6 walls, every section one crease of 45 degrees at wall height 0; verges where asked.
    static CyRoofStyle Rectangle(bool gable, double overhang)
    {
        CyRoofStyle roof = new CyRoofStyle();
        // The corners run counterclockwise, so sections 0 and 2 lie on the 10-long walls and
        // sections 1 and 3 on the 6-long ones.
        double[][] c = { new[] { 0.0, 0 }, new[] { 10.0, 0 }, new[] { 10.0, 6 }, new[] { 0.0, 6 } };
        for (int i = 0; i < 4; i++)
        {
            double[] a = c[i], b = c[(i + 1) % 4];
            CyRoofSection section = new CyRoofSection(new Line3(a[0], a[1], 0, b[0], b[1], 0));
            CyRoofCrease crease = new CyRoofCrease();
            // For a gable the short walls get a vertical crease, which turns them into verges
            // instead of sloped hips.
            crease.Pitch = gable && i % 2 == 1 ? Math.PI / 2 : Math.PI / 4;
            crease.Overhang = overhang;
            crease.Height = 0;
            section.AddCrease(crease);
            roof.AddSection(section);
        }
        return roof;
    }

    static int Count(CyRoofSurface s, int type)
    {
        int n = 0;
        foreach (Vector3 p in s.Points)
            if (((CyRoofEdge)p).IsTyp(type)) n++;
        return n;
    }

    [Fact]
    public void HippedRectangleGivesTwoTrapezoidsTwoTrianglesAndALevelRidge()
    {
        CyRoofStyle roof = Rectangle(false, 0.0);
        Assert.True(roof.ComputeRoof());
        Poly3List all = roof.GetRoofPolygons();
        Assert.Equal(4, all.Count);
        double area = 0;
        foreach (Poly3 p in all) area += p.Area;
        // Every plane slopes at 45 degrees, so the roof covers the 60 plan area divided by cos 45,
        // about 84.85.
        Assert.Equal(60 / Math.Cos(Math.PI / 4), area, 6);
        CyRoofSurface front = roof.GetSection(0).GetCrease(0).GetSurface(0);
        CyRoofSurface side = roof.GetSection(1).GetCrease(0).GetSurface(0);
        // The hips from both ends of a 10-long wall meet 3 in, leaving a ridge of 10 - 6 = 4, so
        // the long walls get trapezoids and the short walls triangles.
        Assert.Equal(4, front.PointCount);
        Assert.Equal(3, side.PointCount);
        Assert.Equal(1, Count(front, CyRoofEdgeInfo.EDGE_Eaves));
        Assert.Equal(1, Count(front, CyRoofEdgeInfo.EDGE_Ridge));
        Assert.Equal(2, Count(front, CyRoofEdgeInfo.EDGE_Angle));
        // The ridge lies half the 6 width in from the eaves, which at 45 degrees is a height of 3.
        Assert.Equal(3.0, roof.Max.z, 6);
        Assert.Same(roof.GetSection(0).GetCrease(0), front.Crease);
    }

    [Theory]
    [InlineData(0.0, 0.0, 3.0)]     // ridge at half the width, 45 degrees
    [InlineData(0.5, -0.5, 3.0)]    // the overhang runs the eaves down and out, the ridge stays
    public void GableRoofHasNoSurfacesOnTheVergesAndTheEavesLowerByTheOverhang(double overhang, double eavesZ, double ridgeZ)
    {
        CyRoofStyle roof = Rectangle(true, overhang);
        Assert.True(roof.ComputeRoof());
        Assert.Equal(0, roof.GetSection(1).GetCrease(0).GetSurfaceCount());
        CyRoofSurface front = roof.GetSection(0).GetCrease(0).GetSurface(0);
        Assert.Equal(2, Count(front, CyRoofEdgeInfo.EDGE_Verge));
        // The test expects an overhang of 0.5 at 45 degrees to drop the eaves by 0.5 and to reach
        // 0.5 past the x = 0 verge wall.
        Assert.Equal(eavesZ, roof.Min.z, 6);
        Assert.Equal(ridgeZ, roof.Max.z, 6);
        Assert.Equal(-overhang, roof.Min.x, 6);
    }

    [Fact]
    public void LayerLiesParallelAtTheGivenDistanceAndLeavesTheBaseRoofAlone()
    {
        CyRoofStyle roof = Rectangle(true, 0.0);
        roof.ComputeRoof();
        CyRoofStyle layer = CyRoofStyle.CreateLayer(roof, 1.0);
        // A layer 1 away, measured square to a 45 degree plane, rises 1 / cos 45 = √2 vertically,
        // so its ridge is at 3 + √2.
        Assert.Equal(3.0 + Math.Sqrt(2), layer.Max.z, 6);
        Assert.Equal(0.0, roof.GetSection(0).GetCrease(0).Height, 6);
        Plane plane = layer.GetSection(0).GetCrease(0).GetSurface(0).GetPolygonPlane();
        // (5, 3, 3) is the middle of the base ridge and lies on the base front plane, so it sits
        // exactly the layer distance from the layer's plane.
        Assert.Equal(1.0, Math.Abs(plane.GetDistance(new Vector3(5, 3, 3))), 6);
    }

    [Fact]
    public void DeleteAligningPointsDropsRepeatedAndInLinePoints()
    {
        Poly3W poly = new Poly3W();
        poly.Closed = true;
        foreach (double[] p in new[] { new[] { 0.0, 0 }, new[] { 1.0, 0 }, new[] { 1.0, 0 }, new[] { 2.0, 0 }, new[] { 2.0, 2 }, new[] { 0.0, 2 } })
            poly.Points.Add(new Vector3(p[0], p[1], 0));
        // Both copies of (1, 0) go, as repeated and as in line between (0, 0) and (2, 0), leaving
        // the four corners.
        Assert.Equal(4, poly.DeleteAligningPoints().PointCount);
    }

    [Fact]
    public void SplinePassesThroughItsPoints()
    {
        Vector2List points = new Vector2List();
        points.Add(new Vector2(0, 0));
        points.Add(new Vector2(1, 1));
        points.Add(new Vector2(2, 0));
        Vector2List curve = CySplineInterPara3.Create(41, points);
        // With 41 samples, index 20 is the middle one, where the curve has to pass through (1, 1).
        Assert.Equal(41, curve.Count);
        Assert.Equal(0.0, curve[0].x, 9);
        Assert.Equal(2.0, curve[40].x, 9);
        Assert.Equal(1.0, curve[20].y, 9);
    }
}
