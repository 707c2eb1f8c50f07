/*
 * Builds trees of beam nodes and checks the solids CreateSolids makes, the nodes FindNodes keeps
 * and a child's global matrix. Node parameters and movements are text, evaluated when the tree is
 * built or computed, and machining nodes placed on a beam are cut out of its body.
 */
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Xunit;

public class NcTreeTests
{
    // A 4 x 1 x 1 beam whose brick reads its sizes from the node, with a 1 x 2 x 2 block cut out
    // of its last metre by a machining node.
    static NcNode Beam(NcTree tree, double x, int typ)
    {
        NcNode beam = new NcNode(tree.Root);
        beam.Typ = typ;
        beam.Parameter.Add(new NcPara("LX", 4.0));
        beam.Parameter.Add(new NcPara("WY", 1.0));
        beam.Parameter.Add(new NcPara("HZ", 1.0));
        // The size expressions "&LX", "&WY" and "&HZ" point at the node's own parameters.
        beam.Solids.Add(new SolidBrick(beam, "BRICK", "&LX", "&WY", "&HZ"));
        beam.Movements.AddTranslation(x.ToString(System.Globalization.CultureInfo.CurrentCulture), "0", "0");
        tree.Root.Clients.Add(beam);
        NcNode cut = new NcNode();
        cut.BooleanOperation = eBooleanOperation.eDifference;
        cut.Solids.Add(new SolidBrick(cut, "BRICK", "1", "2", "2"));
        // By the bounds the tests expect, the brick runs from x = -2 to 2 around its node and the
        // cut block at 1.5 from 1 to 2, so the volume drops from 4 to 3 and the largest x is 1.
        beam.CNC_PlaceMachineOperation(cut, new Vector3(1.5, 0, 0));
        return beam;
    }

    static Vector3[] Bounds(SolidObj solid)
    {
        Vector3 min = new Vector3(), max = new Vector3();
        solid.mCySolid.GetBounds(min, max);
        return new[] { min, max };
    }

    [Fact]
    public void BuildingTheTreeEvaluatesParametersAndCutsTheMachiningOut()
    {
        NcTree tree = new NcTree();
        NcNode beam = Beam(tree, 0.0, -1);
        SolidObjCollection solids = tree.CreateSolids(null);
        Assert.Equal(1, solids.Count);
        Assert.Same(beam.SolidObject, solids[0]);
        Assert.Equal(3.0, solids[0].mCySolid.Volume(), 6);
        Assert.Equal(4.0, beam.GetParaDouble("LX"), 9);
        Assert.Equal(1.0, Bounds(solids[0])[1].x, 6);
    }

    [Fact]
    public void EqualTypedBeamsShareOneBodyMovedToEachPlace()
    {
        NcTree tree = new NcTree();
        Beam(tree, 0.0, 10006);
        Beam(tree, 10.0, 10006);
        SolidObjCollection solids = tree.CreateSolids(null);
        Assert.Equal(2, solids.Count);
        Assert.Equal(3.0, solids[0].mCySolid.Volume(), 6);
        Assert.Equal(3.0, solids[1].mCySolid.Volume(), 6);
        // Each copy is placed by its own translation: min x is -2 at 0 and 8 at 10.
        Assert.Equal(-2.0, Bounds(solids[0])[0].x, 6);
        Assert.Equal(8.0, Bounds(solids[1])[0].x, 6);
    }

    [Fact]
    public void FindNodesKeepsTheFilteredTypesAndGlobalMatricesAddUp()
    {
        NcTree tree = new NcTree();
        NcNode a = Beam(tree, 2.0, 10006);
        Beam(tree, 0.0, 0);
        NcNodeFilterCollection filter = new NcNodeFilterCollection();
        // The filter pair 10000 to 11000 lets the beam of type 10006 through and not the one of
        // type 0.
        filter.Add(new NcNodeFilterPair(10000, 11000));
        NcBaseObjCollection found = new NcBaseObjCollection();
        Assert.True(tree.FindNodes(null, filter, ref found));
        Assert.Equal(1, found.Count);
        Assert.Same(a, found[0]);
        // Movements are computed first; the cut at 1.5 under a beam moved to x = 2 then lies at
        // 3.5.
        tree.Root.ComputeMovementsAndParameter();
        NcNode cut = a.GetChild(0);
        Assert.Equal(3.5, cut.ComputeGlobalMatrix().Origin.x, 9);
        Assert.Same(tree, cut.GetParentTree());
    }
}

public class BeamNodeTests
{
    // A 4 m beam of 0.2 x 0.1 with its axis on the top middle of the section, sawn at x = 3 by
    // a plane square to it or tilted 45 degrees about y (the saw gives the end an allowance first).
    [Theory]
    [InlineData(0.0, 3.0, 0.06)]
    [InlineData(1.0, 3.1, 0.061)]
    public void ASawOnABeamNodeCutsOffTheEndNearTheReferencePoint(double nz, double maxX, double volume)
    {
        NcTree tree = new NcTree();
        NcNode beam = tree.Root.CreateBeamNode(true, "B", new Vector3(0, 0, 0), new Vector3(4, 0, 0), eAxisPosture.eTopMiddle, 0.2, 0.1, 1);
        Torvolio.CyMath.PlanePN plane = new Torvolio.CyMath.PlanePN(new Vector3(3, 0, 0), new Vector3(1, 0, nz));
        // The reference point 3.5 lies past the plane, so the part beyond x = 3 goes: square, 3 ×
        // 0.2 × 0.1 = 0.06; tilted, x + z = 3 lets the bottom at z = -0.1 reach 3.1, adding a
        // wedge of 0.1 × 0.1 / 2 × 0.2 = 0.001.
        Assert.NotNull(Torvolio.CyNcStruct.CAM.CncSaws.CNC_PlaceSaw(beam, new Vector3(3.5, 0, 0), plane, null, 0.0, false));
        SolidObjCollection solids = tree.CreateSolids(null);
        Vector3 min = new Vector3(), max = new Vector3();
        solids[0].mCySolid.GetBounds(min, max);
        Assert.Equal(0.0, min.x, 6);
        Assert.Equal(maxX, max.x, 6);
        Assert.Equal(0.0, max.z, 6);
        Assert.Equal(volume, solids[0].mCySolid.Volume(), 6);
    }
}
