/*
 * Checks the solid modeller. Box builds a box and moves it, and the operators +, - and * combine
 * two solids into a new one while the left operand keeps its volume. The tests read back volumes,
 * face polygons, plane splits and solids computed from CSG trees. Solids are disposable, so each
 * one sits in a using block.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Csg;
using Xunit;

public class SolidTests
{
    static Solid Box(double dx, double dy, double dz, double x, double y, double z)
    {
        Solid s = new Solid();
        s.Box(new Vector3(dx, dy, dz));
        s.Translate(x, y, z);
        return s;
    }

    [Theory]
    [InlineData('+', 1.5, 6)]    // the overlapping unit cubes joined into one box: 1 + 1 - 0.5
    [InlineData('-', 0.5, 6)]
    [InlineData('*', 0.5, 6)]
    public void OperatorsOfTwoBoxesGiveVolumeAndFaces(char op, double volume, int faces)
    {
        using (Solid a = Box(1, 1, 1, 0, 0, 0))
        using (Solid b = Box(1, 1, 1, 0.5, 0, 0))
        {
            // The second cube overlaps the first over x 0.5..1, an overlap of 0.5. The difference
            // is therefore 1 - 0.5 and the intersection 0.5.
            Solid r = op == '+' ? a + b : (op == '-' ? a - b : a * b);
            r.Optimize();
            Assert.Equal(volume, r.Volume(), 6);
            Assert.Equal(faces, r.FacesPolys().Count);
            Assert.True(r.IsComputable);
            Assert.Equal(1.0, a.Volume(), 6);
        }
    }

    [Fact]
    public void FacesComeBackOutwardInTheLibraryWinding()
    {
        using (Solid a = Box(2, 2, 2, -1, -1, -1))
        {
            foreach (Poly3Ex face in a.FacesPolys())
            {
                Vector3 n = face.Contours[0].GetPolygonPlane().Normal;
                Vector3 c = face.Contours[0].GetCenter();
                // For a cube of side 2 centred at the origin, each face centre lies 1 along its
                // outward normal, giving a dot product of 1; an inward face would give -1.
                Assert.True(n.DotProduct(c) > 0.9);
            }
        }
    }

    [Fact]
    public void PolyBoxWithHolesCutsTheClockwiseContours()
    {
        Poly2 outer = new Poly2();
        Poly2 hole = new Poly2();
        foreach (double[] p in new[] { new[] { 0.0, 0 }, new[] { 4.0, 0 }, new[] { 4.0, 4 }, new[] { 0.0, 4 } })
            outer.Points.Add(new Vector2(p[0], p[1]));
        foreach (double[] p in new[] { new[] { 1.0, 1 }, new[] { 1.0, 2 }, new[] { 2.0, 2 }, new[] { 2.0, 1 } })
            hole.Points.Add(new Vector2(p[0], p[1]));
        outer.Closed = hole.Closed = true;
        Poly2List contours = new Poly2List();
        contours.Add(outer);
        contours.Add(hole);
        using (Solid s = new Solid())
        {
            s.PolyBoxWithHoles(contours, 0.0, 2.0);
            // The ring is 4 x 4 - 1 x 1 = 15, extruded from 0 to 2, which gives 30.
            Assert.Equal(30.0, s.Volume(), 6);
        }
    }

    [Fact]
    public void SplitKeepsBothSidesOfThePlaneAndLeavesTheSolid()
    {
        using (Solid a = Box(2, 1, 1, 0, 0, 0))
        using (Solid above = new Solid())
        using (Solid below = new Solid())
        {
            Plane plane = new Plane(Vector3.unitX, 0.5);
            // Cutting the 2-long box at x = 0.5 leaves 1.5 on one side and 0.5 on the other; the
            // single face of material 1 found above is the new cut face.
            a.Split(plane, above, below, 1);
            Assert.Equal(1.5, above.Volume(), 6);
            Assert.Equal(0.5, below.Volume(), 6);
            // The source box and the plane both keep their values after the split.
            Assert.Equal(2.0, a.Volume(), 6);
            Assert.Equal(0.5, plane.D, 9);
            Assert.Single(above.GetFacesPolysMaterialSpecific(1, true));
        }
    }

    [Fact]
    public void CsgTreeDifferenceOfTwoCentredBoxes()
    {
        CsgTree box = new CsgTree(PrimitiveType.Box);
        CsgTree bar = new CsgTree(PrimitiveType.Box);
        CsgNodeSolid node = (CsgNodeSolid)bar.Root;
        node.SolidWidth = 2.0;
        node.SolidDepth = 0.5;
        node.SolidHeight = 2.0;
        // 0.5 is what remains if the first box is a centred unit cube and the bar, wider and
        // taller than it, cuts a 0.5 deep slab straight through it.
        CsgTree tree = new CsgTree(box, bar, BooleanOperation.Difference);
        using (Solid s = tree.Root.ComputeSolid(new Transform3DList()))
        {
            Assert.Equal(0.5, s.Volume(), 6);
        }
    }

    [Fact]
    public void FacesOnAPlaneComeBackFacingAlongIt()
    {
        using (Solid a = Box(2, 2, 2, -1, -1, -1))
        {
            // The plane faces -z through (0, 0, -1), the bottom of the centred box, so exactly one
            // face lies on it.
            Poly3Ex face = Assert.Single(a.GetFacesPolysPlaneSpecific(new Plane(Vector3.negativeUnitZ, new Vector3(0, 0, -1))));
            Assert.True(face.Contours[0].GetPolygonPlane().Normal.NearEqual(Vector3.negativeUnitZ));
        }
    }

    [Fact]
    public void HalfRotationOfAProfileFarFromTheAxisIsHalfTheFullOne()
    {
        CsgTree tree = new CsgTree(PrimitiveType.Rotation);
        CsgNodeRotation node = (CsgNodeRotation)tree.Root;
        node.Poly.Translate(0, 4);    // the 1 by 0.5 profile now spans y 5..5.5
        double full;
        using (Solid s = tree.Root.ComputeSolid(new Transform3DList()))
            full = s.Volume();
        // Swept volume is profile area times centroid radius times angle, so sweeping π gives half
        // of the full turn's volume.
        node.Angle = Math.PI;
        using (Solid s = tree.Root.ComputeSolid(new Transform3DList()))
            Assert.Equal(full / 2, s.Volume(), 3);
    }
}
