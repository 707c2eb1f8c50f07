/*
 * Tests the plane and space geometry: intersections, polygon area and winding, offsets, matrices
 * and transforms, boxes, polygon difference and dissection. Square gives the 2 × 2 square at the
 * origin in either winding. The matrix tests pin the row-vector form p' = p M, where the left
 * factor acts first.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Xunit;

namespace Torvolio.CyMath.Tests
{
  public class GeometryTests
  {
    static Poly2 Square(bool counterClockwise)
    {
      Poly2 p = Poly2.CreateShapeRectangular(0, 0, 2, 2);
      if (!counterClockwise)
        p.Points.Reverse();
      return p;
    }

    [Fact]
    public void LinePiercesPlaneAndParallelLineMissesIt()
    {
      // The line through (1, 2, 5) and (1, 2, 4) is vertical and meets z = 3 at (1, 2, 3); the
      // second line stays at z = 5 and gives null.
      Vector3 hit = Vector3.IntersectionLinePlane(new Vector3(1, 2, 5), new Vector3(1, 2, 4), new Vector3(0, 0, 3), Vector3.unitZ);
      Assert.True(hit.NearEqual(new Vector3(1, 2, 3)));
      Assert.Null(Vector3.IntersectionLinePlane(new Vector3(0, 0, 5), new Vector3(1, 0, 5), new Vector3(0, 0, 3), Vector3.unitZ));

      Plane plane = new Plane(Vector3.unitZ, new Vector3(0, 0, 3));
      // A ray counts only forward: from z = 5 heading down it reaches the plane, heading up it
      // does not.
      Assert.True(plane.Intersection(new Ray(new Vector3(0, 0, 5), new Vector3(0, 0, -2))).IsIntersecting);
      Assert.False(plane.Intersection(new Ray(new Vector3(0, 0, 5), Vector3.unitZ)).IsIntersecting);
    }

    [Theory]
    [InlineData(1, 1, 1, -1, Intersection2.LineIntersectionType.InsideBoth)]
    [InlineData(3, 1, 3, -1, Intersection2.LineIntersectionType.InsideLine2)]
    [InlineData(3, 3, 3, 2, Intersection2.LineIntersectionType.Outer)]
    [InlineData(0, 1, 2, 1, Intersection2.LineIntersectionType.None)]
    [InlineData(3, 0, 4, 0, Intersection2.LineIntersectionType.Collinear)]
    public void TwoLinesIntersectionType(double x1, double y1, double x2, double y2, Intersection2.LineIntersectionType expected)
    {
      // Against (0, 0)–(2, 0): (1, 0) lies on both; (3, 0) lies past the first's end but on the
      // second; for (3, 3)–(3, 2) it lies on neither; y = 1 is parallel; y = 0 is collinear.
      var r = Intersection2.IntersectionTwoLines(new Vector2(0, 0), new Vector2(2, 0), new Vector2(x1, y1), new Vector2(x2, y2));
      Assert.Equal(expected, r.Type);
    }

    [Theory]
    [InlineData(true, 1)]
    [InlineData(false, 2)]
    public void PolygonMeetsLineOnItsEdges(bool insideBoth, int expected)
    {
      // The line x = 1 from y = -1 to 0.5 meets the bottom edge at (1, 0); the top edge's crossing
      // at (1, 2) lies past its end, so it counts only when insideBoth is false.
      Vector2List hits = Square(true).IntersectLine(new Line2(1, -1, 1, 0.5), insideBoth);
      Assert.Equal(expected, hits.Count);
      Assert.Contains(hits, v => v.NearEqual(new Vector2(1, 0)));
    }

    [Fact]
    public void SelfIntersectingPolygonIsFoundByEdgeLambdas()
    {
      // The edges (0, 0)–(2, 2) and (2, 0)–(0, 2) cross at (1, 1), and Split is expected to part
      // the bow tie there into two triangles of area 1 each.
      Poly2 bowTie = new Poly2();
      bowTie.Points.Add(new Vector2(0, 0));
      bowTie.Points.Add(new Vector2(2, 2));
      bowTie.Points.Add(new Vector2(2, 0));
      bowTie.Points.Add(new Vector2(0, 2));
      bowTie.Closed = true;
      Assert.True(bowTie.IsSelfIntersecting);
      Assert.False(Square(true).IsSelfIntersecting);

      List<Poly2> pieces = Poly2.Split(bowTie, 1e-8);
      Assert.Equal(2, pieces.Count);
      Assert.All(pieces, p => Assert.Equal(1.0, p.Area, 6));
    }

    [Theory]
    [InlineData(1.0, 0.00005, true)]
    [InlineData(2.0, 0.0, true)]
    [InlineData(3.0, 0.0, false)]
    public void PointIsOnTheSegmentOnlyBetweenItsEnds(double x, double y, bool expected)
    {
      // With tolerance 0.0001, y = 0.00005 is close enough, the end (2, 0) counts as on, and (3,
      // 0) on the extended line does not.
      Assert.Equal(expected, Vector2.IsPointOnLine(new Vector2(x, y), new Vector2(0, 0), new Vector2(2, 0), 0.0001));
    }

    [Theory]
    [InlineData(true, 4.0, Util.WindingRule.CounterClockwise)]
    [InlineData(false, -4.0, Util.WindingRule.Clockwise)]
    public void PolygonAreaAndOrientation(bool counterClockwise, double signedArea, Util.WindingRule winding)
    {
      Poly2 p = Square(counterClockwise);
      Assert.Equal(signedArea, p.SignedArea, 9);
      Assert.Equal(4.0, p.Area, 9);
      Assert.Equal(winding, p.Winding);

      p.Winding = winding == Util.WindingRule.Clockwise ? Util.WindingRule.CounterClockwise : Util.WindingRule.Clockwise;
      Assert.Equal(-signedArea, p.SignedArea, 9);
    }

    [Fact]
    public void GridRowProfileKeepsTheWindingItWasDrawnWith()
    {
      // BaseGridRowElement asks for AntiClockwise, where its Brivelin copy asks for Undefined: the profile is not turned.
      Poly3 profile = new Profile2(Square(false)).GetPoly3(true, Util.WindingRule.AntiClockwise);
      Assert.Equal(Util.WindingRule.Clockwise, new Poly2(profile, Util.AxisType.Z).Winding);
    }

    [Fact]
    public void InflateGrowsACounterClockwiseSquare()
    {
      Poly2 p = Square(true);
      // An offset of 0.5 on each side turns 2 × 2 into 3 × 3, area 9, with the low corner at
      // (-0.5, -0.5).
      Assert.True(p.Inflate(0.5));
      Assert.Equal(9.0, p.Area, 6);
      Assert.True(p.GetBBox().min.NearEqual(new Vector2(-0.5, -0.5)));
    }

    [Fact]
    public void ClockwiseSquareIsARectangle()
    {
      Assert.True(Square(false).IsRectangle);
    }

    [Fact]
    public void LineOfTwoPointsMovesParallelInThePlan()
    {
      // The open line from (0, 0) to (4, 0) at z = 1 moves by 1 to its right, to y = -1, and keeps
      // its height.
      var line = new Poly3(new Vector3List { new Vector3(0, 0, 1), new Vector3(4, 0, 1) }, false);
      Assert.True(line.MoveEdgeParallel(0, 1.0));
      Assert.True(line.Points[0].NearEqual(new Vector3(0, -1, 1)) && line.Points[1].NearEqual(new Vector3(4, -1, 1)));
    }

    [Fact]
    public void MovedSideEdgeOfATrapezoidEndsOnItsNeighboursLines()
    {
      var trapezoid = new Poly3(new Vector3List { new Vector3(0, 0, 0), new Vector3(4, 0, 0), new Vector3(3, 3, 0), new Vector3(0, 3, 0) }, true);
      // Edge 1 runs from (4, 0) to (3, 3), length √10; shifted by its outward normal (3, 1)/√10,
      // it meets y = 0 at 4 + 3/√10 + 1/(3√10) = 4 + √10/3.
      Assert.True(trapezoid.MoveEdgeParallel(1, 1.0));
      // the sloped edge moved outward; its ends slide along the bottom and top edges
      Assert.Equal(0.0, trapezoid.Points[1].y, 6);
      Assert.Equal(3.0, trapezoid.Points[2].y, 6);
      Assert.Equal(4.0 + Math.Sqrt(10) / 3, trapezoid.Points[1].x, 6);
    }

    [Fact]
    public void PathOutlineLiesAtItsOriginAndScalesAroundIt()
    {
      Path2 path = new Path2();
      path.Origin.Set(-1, -0.5);
      // The ellipse's box runs from the origin (-1, -0.5) to (1, 0.5), centred on (0, 0);
      // ScaleTo(4, 2) keeps the low corner on the origin and doubles the width to 4.
      path.AddEllipse(1, 0.5);
      Assert.True(path.GetBBox().GetCenter().NearEqual(new Vector2(0, 0)));
      path.ScaleTo(4, 2);
      Assert.True(path.GetBBox().min.NearEqual(new Vector2(-1, -0.5)));
      Assert.Equal(4.0, path.GetBBox().Width, 9);
    }

    [Theory]
    [InlineData(ArchType.Semi)]
    [InlineData(ArchType.Segmental)]
    [InlineData(ArchType.Pointed)]
    public void ArchOutlineFillsItsBoxAndKeepsItsRiseInside(ArchType type)
    {
      ShapeArch arch = new ShapeArch();
      arch.Type = type;
      arch.ArchRiseTop = 3.0;
      // A rise of 3 cannot fit the 2 × 2 box, so Compute lowers it to 2; the contour fills the
      // box, runs counterclockwise and covers less than the box's 4.
      arch.Compute(new Vector2(0, 0), new Vector2(2, 2));
      Assert.Equal(2.0, arch.ArchRiseTop, 9);
      BBox2 box = arch.Contour.GetBBox();
      Assert.True(box.min.NearEqual(new Vector2(0, 0)) && box.max.NearEqual(new Vector2(2, 2)));
      Assert.True(arch.Contour.SignedArea > 0.0 && arch.Contour.Area < 4.0);
    }

    [Fact]
    public void EdgeBehindANearerTriangleIsCutAway()
    {
      HiddenLine.HiddenLine hiddenLine = new HiddenLine.HiddenLine(HiddenLine.eUnitOfMeasurement.Millimeter);
      hiddenLine.AddTriangle(new Vector3(0, 0, 1), new Vector3(4, 0, 1), new Vector3(0, 4, 1), false, false, false, false, null);
      // Only the second triangle's first edge, y = 1 from x = -2 to 6, is passed with true; the
      // triangle at z = 1 covers it from x = 0 to 3, where x + y ≤ 4, leaving pieces of 2 and 3
      // that sum to 5.
      hiddenLine.AddTriangle(new Vector3(-2, 1, 0), new Vector3(6, 1, 0), new Vector3(2, 5, 0), true, false, false, false, null);
      Poly2List visible = hiddenLine.Compute();
      Assert.Equal(2, visible.Count);
      Assert.Equal(5.0, visible[0].Points[0].GetDistanceTo(visible[0].Points[1]) + visible[1].Points[0].GetDistanceTo(visible[1].Points[1]), 6);
    }

    [Fact]
    public void OutlineIsAppendedFromItsStartIndexRoundToTheStart()
    {
      Vector3List square = Poly3.CreateShapeRectangular(2, 2).Points;
      Vector3List joined = new Vector3List();
      // Starting at index 2 wraps round to the order 2, 3, 0, 1, and the same point objects are
      // added, not copies.
      joined.AddRange(square, 2);
      Assert.Equal(4, joined.Count);
      Assert.Same(square[2], joined[0]);
      Assert.Same(square[1], joined[3]);
      // A new vector with square[1]'s coordinates is found at 3, so with true the lookup compares
      // coordinates.
      Assert.Equal(3, joined.IndexOf(new Vector3(square[1]), true));
    }

    [Fact]
    public void MatrixTimesInverseIsIdentity()
    {
      Matrix4 m = Matrix4.RotationX(0.3) * Matrix4.Scaling(2, 3, 4) * Matrix4.Translation(1, -2, 5);
      Assert.True((m * Matrix4.Invert(m)).IsIdentity);
      Assert.Throws<InvalidOperationException>(() => Matrix4.Invert(Matrix4.Scaling(1, 0, 1)));
    }

    [Fact]
    public void ComposedTransformAppliesLeftMatrixFirst()
    {
      // Scaling first sends (1, 1, 1) to (2, 2, 2), then the translation gives (3, 2, 2); the
      // other order would give (4, 2, 2).
      Vector3 p = (Matrix34.Scaling(2, 2, 2) * Matrix34.Translation(1, 0, 0)).MultPoint(new Vector3(1, 1, 1));
      Assert.True(p.NearEqual(new Vector3(3, 2, 2)));

      Matrix34 toLocal = Matrix34.FromTwoPointsInvers(new Vector3(1, 1, 0), new Vector3(1, 4, 0));
      Assert.True(toLocal.MultPoint(new Vector3(1, 4, 0)).NearEqual(new Vector3(3, 0, 0)));
    }

    [Fact]
    public void MatricesMapRowVectorsWithTheTranslationInRowThree()
    {
      // p' = p M: RotationY(0, -1) turns z onto +x (Solid's sweeps), the translation follows.
      Matrix4 m = Matrix4.RotationY(0.0, -1.0) * Matrix4.Translation(1, 2, 3);
      // (0, 0, 2) turns onto (2, 0, 0), then moves by (1, 2, 3) to (3, 2, 3).
      Assert.True(m.MultPoint(new Vector3(0, 0, 2)).NearEqual(new Vector3(3, 2, 3)));
      Assert.Equal(new double[] { 1, 2, 3 }, new[] { m[3, 0], m[3, 1], m[3, 2] });
      Assert.Equal(new double[] { 1, 2, 3 }, new[] { m.AsArray[12], m.AsArray[13], m.AsArray[14] });

      // An edge from (1, 1) at its angle onto +x, read the way the roof callers read it.
      Matrix34 toEdge = Matrix34.Translation(-1, -1, 0) * Matrix34.RotationZ(Math.Atan2(3, 0));
      Assert.Equal(3.0, 1 * toEdge[0, 0] + 4 * toEdge[1, 0] + toEdge[3, 0], 9);
      Assert.Equal(0.0, 1 * toEdge[0, 1] + 4 * toEdge[1, 1] + toEdge[3, 1], 9);
      Assert.True(new Matrix4(toEdge).Inverse().MultPoint(new Vector3(3, 0, 0)).NearEqual(new Vector3(1, 4, 0)));

      // Points turn the way the matrices do (Solid turns its faces and itself together).
      Vector3 q = new Vector3(1, 4, 0);
      // Relative to (1, 1), (0, 3) turns onto (3, 0): a positive angle turns clockwise seen from
      // +z.
      q.Rotate(new Vector3(1, 1, 0), Vector3.unitZ, Math.Atan2(3, 0));
      Assert.True(q.NearEqual(new Vector3(4, 1, 0)));
    }

    [Fact]
    public void TransformAppendsOperationsAndResetsParts()
    {
      Transform3D t = new Transform3D();
      int changes = 0;
      t.Changed += delegate { changes++; };
      t.Scale(2, 2, 2);
      t.RotateZ(Math.PI / 2);
      t.Move(new Vector3(1, 0, 0));
      // (1, 0, 0) is scaled to (2, 0, 0), turned to (0, -2, 0) and moved to (1, -2, 0), so the
      // operations apply in the order they were added.
      Assert.True(t.Matrix.MultPoint(new Vector3(1, 0, 0)).NearEqual(new Vector3(1, -2, 0)));
      Assert.True(t.InverseMatrix.MultPoint(new Vector3(1, -2, 0)).NearEqual(new Vector3(1, 0, 0)));

      t.ResetRotation();
      Assert.True(t.Matrix.MultPoint(new Vector3(1, 0, 0)).NearEqual(new Vector3(3, 0, 0)));
      t.ResetScale();
      Assert.True(t.Matrix.MultPoint(new Vector3(1, 0, 0)).NearEqual(new Vector3(2, 0, 0)));
      // Each of the three operations and two resets raises Changed once, five in all.
      Assert.Equal(5, changes);
      Assert.True(t.Dirty);
    }

    [Fact]
    public void DecomposeGivesBackScaleTranslationAndRotation()
    {
      Matrix4 m = Matrix4.Scaling(2, 3, 4) * Matrix4.RotationX(0.2) * Matrix4.RotationY(-0.4) * Matrix4.RotationZ(1.1) * Matrix4.Translation(5, 6, 7);
      Vector3 s = new Vector3(), t = new Vector3(), r = new Vector3(), sh = new Vector3();
      // Decompose writes into the vectors it is given; the rotation comes back as the x, y and z
      // angles used to build m.
      Matrix4.Decompose(m, s, t, r, sh);
      Assert.True(s.NearEqual(new Vector3(2, 3, 4)));
      Assert.True(t.NearEqual(new Vector3(5, 6, 7)));
      Assert.True(r.NearEqual(new Vector3(0.2, -0.4, 1.1)));
    }

    [Fact]
    public void BoundingBoxUnion()
    {
      BBox2 box = new BBox2();
      Assert.True(box.IsEmpty);
      box.AddBounds(new BBox2(new Vector2(1, 1), new Vector2(2, 3)));
      box.AddBounds(new BBox2());
      box.AddBounds(new BBox2(new Vector2(-1, 2), new Vector2(0, 5)));
      Assert.True(box.min.NearEqual(new Vector2(-1, 1)) && box.max.NearEqual(new Vector2(2, 5)));

      BBox3 box3 = new BBox3();
      box3.AddBounds(new Line3(new Vector3(0, 0, 0), new Vector3(1, 2, 3)).GetBBox());
      box3.AddBounds(new Line3(new Vector3(-1, 5, 1), new Vector3(0, 0, 0)).GetBBox());
      // The two line boxes together span x from -1 to 1, y from 0 to 5 and z from 0 to 3.
      Assert.Equal(2.0, box3.Width, 9);
      Assert.Equal(5.0, box3.Depth, 9);
      Assert.Equal(3.0, box3.Height, 9);
    }

    [Fact]
    public void DifferenceOfVerticalPolygonsStaysInTheirPlane()
    {
      Poly3 wall = new Poly3(Square(true), 0.0);
      // The rotation and move stand the square up in the plane y = 3, its plan y becoming height
      // z, as the inside checks show.
      wall.Transform(Matrix4.RotationX(-Math.PI / 2) * Matrix4.Translation(0, 3, 0));
      Poly3 hole = new Poly3(Poly2.CreateShapeRectangular(0.5, 0.5, 1.5, 1.5), 0.0);
      hole.Transform(Matrix4.RotationX(-Math.PI / 2) * Matrix4.Translation(0, 3, 0));

      Assert.True(wall.IsPointInside(new Vector3(0.2, 3, 1.8)));
      Assert.False(wall.IsPointInside(new Vector3(2.5, 3, 1)));

      List<Poly3> pieces = Poly3.Difference(wall, hole);
      double area = 0;
      foreach (Poly3 p in pieces)
      {
        // Pieces facing -y add their area and the others subtract it, so the total comes to 4 - 1
        // = 3 in size.
        area += p.GetPolygonPlane().Normal.DotProduct(Vector3.negativeUnitY) > 0 ? p.Area : -p.Area;
        foreach (Vector3 v in p.Points)
          Assert.Equal(3.0, v.y, 6);
      }
      Assert.Equal(3.0, Math.Abs(area), 6);
    }
      [Fact]
    public void DissectionCutsHolesAwayIntoRectanglesAndTrapezoids()
    {
      Poly3Ex plate = new Poly3Ex(new Poly3(Poly2.CreateShapeRectangular(0, 0, 4, 4), 1.0));
      plate.AddHole(new Poly3(Poly2.CreateShapeRectangular(1, 1, 2, 2), 1.0));
      DissectionResult3 parts = plate.Dissect();
      double area = 0;
      foreach (Rect3 r in parts.Rectangles)
        area += r.Width * r.Height;
      // The 4 × 4 plate less its 1 × 1 hole leaves 15, all of it in rectangles.
      Assert.Equal(15.0, area, 6);
      Assert.Empty(parts.Polygons);

      Poly2 trapezoid = new Poly2();
      foreach (Vector2 v in new[] { new Vector2(0, 0), new Vector2(4, 0), new Vector2(3, 2), new Vector2(1, 2) })
        trapezoid.Points.Add(v);
      trapezoid.Closed = true;
      Trapezoid3 t = Assert.Single(new Poly3Ex(new Poly3(trapezoid, 0.0)).Dissect().Trapezoids);
      Assert.Equal(6.0, t.Area, 6);

      Triangle3List halves = new Triangle3List();
      halves.Add(new Triangle3(new Vector3(0, 0, 0), new Vector3(3, 0, 0), new Vector3(0, 2, 0)));
      halves.Add(new Triangle3(new Vector3(3, 2, 0), new Vector3(0, 2, 0), new Vector3(3, 0, 0)));
      Rect3 rect = Assert.Single(halves.ExtractRectangles());
      // The two triangles of a 3 × 2 rectangle are taken out of the list and returned as one
      // rectangle of 6.
      Assert.Empty(halves);
      Assert.Equal(6.0, rect.Width * rect.Height, 6);
    }
  }
}
