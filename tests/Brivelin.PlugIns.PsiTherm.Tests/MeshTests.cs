using System.Collections.Generic;
using A;
using Brivelin.PlugIns.PsiTherm.Calculation;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Mesh;
using DraraLio;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Xunit;

namespace Brivelin.PlugIns.PsiTherm.Tests
{
	/// <summary>
	/// The mesh (LR with its regions) of a wall of two layers: gridded, joined along the layer border,
	/// refined and smoothed, its heat model carries U times the temperature difference.
	/// </summary>
	public class MeshTests
	{
		private class WallMesh : LR
		{
			public WallMesh(PsiDetailElement detail) : base(detail) { }

			public HeatConduction2D Build()
			{
				LR.V(LR.iv);
				foreach (ForeignRegion region in ii)
				{
					double size = region.GetElementSize(1.0);
					region.ElementSize = new Vector2(size, size);
					region.MinElementSize = size / 3.0;
					region.CreateEdges(ij);
					region.ConnectEdges();
				}
				K();
				BL();
				LL();
				AL();
				asw();
				K();
				List<WM> open;
				List<XR> connectors;
				bool failed;
				JoinBorders(out open, out connectors);
				SetupBorderElements(connectors, out failed);
				PairOpenEdges(open);
				K();
				Assert.True(asz());
				return P(eMeshCalcType.psiValue);
			}
		}

		private static ForeignRegion Layer(Document doc, LR mesh, double x0, double x1, double lambda, eSuperEleMeshDensity density, double y0 = 0.0, double y1 = 1.0)
		{
			SuperElementBaseProperties props = new SuperElementBaseProperties(typeof(SuperElementPoly), 0);
			props.IsOrthotropic = true;
			props.Lambda = lambda;
			props.LambdaY = lambda;
			props.MeshDensity = density;
			Poly2 poly = new Poly2();
			poly.AddPoint(new Vector2(x0, y0));
			poly.AddPoint(new Vector2(x1, y0));
			poly.AddPoint(new Vector2(x1, y1));
			poly.AddPoint(new Vector2(x0, y1));
			SuperElementPoly area = new SuperElementPoly(doc, false, new Poly3(poly), new Filled2DProperties(typeof(SuperElementPoly), 0, Filled2DType.Poly), props);
			Poly2ExList contours = new Poly2ExList();
			contours.Add(new Poly2Ex(poly));
			return new ForeignRegion(area.SuperProps, contours, area, mesh);
		}

		/// <summary>Equal grids meet node to node; a finer outer layer leaves hanging nodes on the border
		/// that the border elements are split at.</summary>
		[Theory]
		[InlineData(eSuperEleMeshDensity.middle)]
		[InlineData(eSuperEleMeshDensity.tenuous)]
		public void TwoLayerWallCarriesUTimesTemperatureDifference(eSuperEleMeshDensity outerDensity)
		{
			Document doc = new Document();
			PsiDetailElement detail = new PsiDetailElement(doc, new Filled2DProperties(typeof(PsiDetailElement), 0, Filled2DType.Poly),
				new PsiDetailProperties(typeof(PsiDetailElement), 0));
			WallMesh mesh = new WallMesh(detail);
			mesh.ii.Add(Layer(doc, mesh, 0.0, 0.2, 1.0, eSuperEleMeshDensity.middle));
			mesh.ii.Add(Layer(doc, mesh, 0.2, 0.37, 0.04, outerDensity));
			mesh.il.Add(new BoundaryColum(new Line2(new Vector2(0.0, 0.0), new Vector2(0.0, 1.0)), 3, 1.0 / 0.13, 20.0, null));
			mesh.il.Add(new BoundaryColum(new Line2(new Vector2(0.37, 0.0), new Vector2(0.37, 1.0)), 3, 1.0 / 0.04, -5.0, null));

			HeatConduction2D heat = mesh.Build();

			Assert.True(heat.ExternStep005_Solve());
			Assert.Equal(25.0 / (0.13 + 0.2 / 1.0 + 0.17 / 0.04 + 0.04), heat.HeatFlowPerMeter, 6);
		}

		/// <summary>A slab 1E-08 higher than ten grid rows (its grid leaves a row of flat cells) under a wall with
		/// a plaster strip, whose coarse cells meet insulation of other grids on two sides (a piece split again by a
		/// later border connector): the joined, refined net links no edge to an element it replaced.</summary>
		[Fact]
		public void JoinedNetLinksOnlyItsOwnEdges()
		{
			Document doc = new Document();
			PsiDetailElement detail = new PsiDetailElement(doc, new Filled2DProperties(typeof(PsiDetailElement), 0, Filled2DType.Poly),
				new PsiDetailProperties(typeof(PsiDetailElement), 0));
			FemMesh2D mesh = new FemMesh2D(detail);
			mesh.Edges.Add(Layer(doc, mesh, -0.31, 0.0, 2.3, eSuperEleMeshDensity.middle, -0.30000001, -0.1));
			mesh.Edges.Add(Layer(doc, mesh, -0.31, -0.01, 0.5, eSuperEleMeshDensity.middle, -0.1, 1.0));
			mesh.Edges.Add(Layer(doc, mesh, -0.01, 0.0, 0.7, eSuperEleMeshDensity.gross, -0.1, 1.0));
			mesh.Edges.Add(Layer(doc, mesh, 0.0, 0.02, 0.04, eSuperEleMeshDensity.gross, -0.05, 0.0));
			mesh.Edges.Add(Layer(doc, mesh, 0.0, 1.0, 0.04, eSuperEleMeshDensity.middle, -0.1, -0.05));
			Assert.True(mesh.ValidateMaterials());

			mesh.GenerateNet();

			HashSet<WM> net = new HashSet<WM>();
			foreach (KM element in mesh.ij)
			{
				net.UnionWith(element.hm);
			}
			Assert.DoesNotContain(net, edge => edge.hf != null && !net.Contains(edge.hf));
		}
	}
}
