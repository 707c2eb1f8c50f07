/*
 * Checks a two-dimensional heat conduction solver against the exact answer for a two-layer wall.
 * Wall feeds the mesh through the numbered ExternStep calls in order: counts, node coordinates,
 * materials, triangles, then boundary segments. Each test solves with step 005 and compares
 * temperatures, heat flows, a refined mesh or isotherm lines with the linear profile that Expected
 * gives.
 */
using System;
using DraraLio;
using DraraLio.FemMath;
using Xunit;

namespace DraraLio.Tests
{
    // A wall 0.1 m high of two layers, fed the way the thermal bridge plug-in feeds its mesh:
    // 0.2 m of lambda 1 and 0.1 m of lambda 0.5, 20 C inside (Rsi 0.13), -5 C outside (Rse 0.04),
    // adiabatic top and bottom. R = 0.57, q = 25 / 0.57 W/m2, the profile is linear in each layer.
    public class HeatConduction2DTests
    {
        /// <summary>
        /// Column x positions; the layer boundary at 0.2 is a column, so each triangle lies in one
        /// material.
        /// </summary>
        private static readonly double[] Xs = { 0.0, 0.1, 0.2, 0.25, 0.3 };
        /// <summary>
        /// Heat flux through the whole build-up, about 43.86 W/m2.
        /// </summary>
        private const double Q = 25.0 / 0.57;

        /// <summary>
        /// Nodes 1..5 form the bottom row (y = 0) and nodes 6..10 the top row (y = 0.1), so node
        /// cols + i + 1 sits above node i + 1.
        /// </summary>
        private static HeatConduction2D Wall(StiffnessMatrixBase.SolverType solver, bool withTemperatures = true, double inside = 20.0, double outside = -5.0)
        {
            HeatConduction2D heat = new HeatConduction2D(solver);
            int cols = Xs.Length;
            // These are the counts the loops below fill: 10 nodes, 8 triangles, 2 materials and 10
            // boundary segments (2 sides plus 2 per column gap).
            heat.ExternStep001_Init(2 * cols, 2 * (cols - 1), 2, 2 * cols);
            for (int i = 0; i < cols; i++)
            {
                heat.ExternStep002_SetNodeCoord(i + 1, Xs[i], 0.0);
                heat.ExternStep002_SetNodeCoord(cols + i + 1, Xs[i], 0.1);
            }
            heat.ExternStep003_SetMaterial(1, 1.0, 0L);
            heat.ExternStep003_SetMaterial(2, 0.5, 0.5, (long)HeatConduction2D.eMaterialInfoFlags.Modul);
            int e = 1;
            for (int i = 0; i < cols - 1; i++)
            {
                // Gaps starting at x 0 and 0.1 get lambda 1; gaps starting at 0.2 and 0.25 get
                // lambda 0.5.
                int mat = Xs[i] < 0.2 ? 1 : 2;
                int a = i + 1, b = i + 2, c = cols + i + 2, d = cols + i + 1;
                // Each column quad a-b-c-d is split along its diagonal a-c into two
                // counter-clockwise triangles.
                heat.ExternStep004_SetElement(e++, a, b, c, mat, true);
                heat.ExternStep004_SetElement(e++, c, d, a, mat, true);
            }
            int s = 1;
            // Group 1 is the inside edge, nodes 1 to 6; group 2 is the outside edge, nodes 5 to
            // 10.
            heat.ExternStep004_SetBoundary(s++, 1, cols + 1, 1, withTemperatures ? 1 : 2, inside, 0.13);
            heat.ExternStep004_SetBoundary(s++, 2, cols, 2 * cols, withTemperatures ? 1 : 2, outside, 0.04);
            for (int i = 0; i < cols - 1; i++)
            {
                // Group 3 holds the top and bottom edges, with type 2 and both values 0.
                heat.ExternStep004_SetBoundary(s++, 3, i + 1, i + 2, 2, 0.0, 0.0);
                heat.ExternStep004_SetBoundary(s++, 3, cols + i + 2, cols + i + 1, 2, 0.0, 0.0);
            }
            return heat;
        }

        /// <summary>
        /// Surface temperature t0 = 20 - 43.86 * 0.13, about 14.30; that gives about 5.53 at x =
        /// 0.2 and about -3.25 at x = 0.3, which equals -5 + 43.86 * 0.04.
        /// </summary>
        private static double Expected(double x)
        {
            double t0 = 20.0 - Q * 0.13;
            return x <= 0.2 ? t0 - Q * x : t0 - Q * 0.2 - Q * (x - 0.2) / 0.5;
        }

        [Theory]
        [InlineData(StiffnessMatrixBase.SolverType.SkylineMatrix)]
        [InlineData(StiffnessMatrixBase.SolverType.Invalid)]
        [InlineData(StiffnessMatrixBase.SolverType.solv_CGIte_with_precondition)]
        public void TwoLayerWallHasLinearProfileAndFluxDeltaTOverR(StiffnessMatrixBase.SolverType solver)
        {
            HeatConduction2D heat = Wall(solver);
            // If the solve fails, the exception it kept becomes the assertion message.
            Assert.True(heat.ExternStep005_Solve(), heat.Exception?.ToString());
            for (int i = 0; i < Xs.Length; i++)
            {
                // The bottom node and the top node of a column must match, so nothing flows
                // vertically.
                Assert.Equal(Expected(Xs[i]), heat.GetTemperature(i + 1), 6);
                Assert.Equal(Expected(Xs[i]), heat.GetTemperature(Xs.Length + i + 1), 6);
            }
            // Flux times the 0.1 m wall height.
            Assert.Equal(Q * 0.1, heat.HeatFlowPerMeter, 6);
            var flows = heat.CalcBoundaryFlowList();
            // One flow per boundary group: inside, outside and the adiabatic edges.
            Assert.Equal(3, flows.Count);
            Assert.Equal(Q * 0.1, flows[0].q, 6);
            Assert.Equal(-Q * 0.1, flows[1].q, 6);
            Assert.Equal(0.0, flows[2].q, 9);
            Assert.Equal(Expected(0.3), flows[1].minFaceTemp, 6);
        }

        [Fact]
        public void RefinedNetSplitsEveryTriangleInFourAndKeepsTheSolution()
        {
            HeatConduction2D heat = Wall(StiffnessMatrixBase.SolverType.SkylineMatrix);
            HeatConduction2D fine = heat.CreateRefinedNetE4();
            // The 8 triangles become 32, and node 1 still sits at x = 0 with the same temperature.
            Assert.Equal(4 * heat.CntElements, fine.CntElements);
            Assert.True(fine.ExternStep005_Solve(), fine.Exception?.ToString());
            Assert.Equal(Q * 0.1, fine.HeatFlowPerMeter, 6);
            Assert.Equal(0.0, fine.Extern_GetCoordinate(1).X);
            Assert.Equal(Expected(0.0), fine.GetTemperature(1), 6);
        }

        [Fact]
        public void PlotIsothermOfTenDegreesIsAVerticalLineWhereTheProfileIsTen()
        {
            HeatConduction2D heat = Wall(StiffnessMatrixBase.SolverType.SkylineMatrix);
            Assert.True(heat.ExternStep005_Solve());
            var plot = heat.GetSolutionToDraw(5f, null);
            // (14.30 - 10) / 43.86 is about 0.098 m, still inside the first layer.
            double x10 = (Expected(0.0) - 10.0) / Q;
            var iso = plot.IsoThermList.Find(p => Math.Abs(p.nodes[0].temperature - 10f) < 1e-3f);
            Assert.NotNull(iso);
            foreach (var n in iso.nodes)
                Assert.Equal(x10, n.X, 4);
            // The line spans the full 0.1 m height.
            Assert.Equal(0.1, Math.Abs(iso.nodes[0].Y - iso.nodes[iso.nodes.Count - 1].Y), 4);
        }

        [Fact]
        public void IsothermsFollowAStepBelowATenth()
        {
            HeatConduction2D heat = Wall(StiffnessMatrixBase.SolverType.SkylineMatrix);
            Assert.True(heat.ExternStep005_Solve());
            var plot = heat.GetSolutionToDraw(0.08f, null);
            // Levels run from -3.2 in steps of 0.08, so 10.08 is one of them.
            var iso = plot.IsoThermList.Find(p => Math.Abs(p.nodes[0].temperature - 10.08f) < 1e-3f);
            Assert.NotNull(iso);
            foreach (var n in iso.nodes)
                Assert.Equal((Expected(0.0) - 10.08) / Q, n.X, 4);
        }

        [Fact]
        public void WallAtZeroOnBothSidesIsZeroThroughout()
        {
            HeatConduction2D heat = Wall(StiffnessMatrixBase.SolverType.Invalid, inside: 0.0, outside: 0.0);
            Assert.True(heat.ExternStep005_Solve(), heat.Exception?.ToString());
            // Checks every node, both rows.
            for (int i = 1; i <= 2 * Xs.Length; i++)
                Assert.Equal(0.0, heat.GetTemperature(i), 9);
        }

        [Fact]
        public void ModelWithoutTemperatureBoundaryFailsWithException()
        {
            // Every segment is given type 2, like the adiabatic edges. The solve should return
            // false and keep the exception on the object.
            HeatConduction2D heat = Wall(StiffnessMatrixBase.SolverType.SkylineMatrix, withTemperatures: false);
            Assert.False(heat.ExternStep005_Solve());
            Assert.IsType<InvalidOperationException>(heat.Exception);
        }
    }
}
