using System;
using System.Collections.Generic;
using System.ComponentModel;
using A;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Mesh;
using DraraLio;
using DraraLio.FVM;

namespace Brivelin.PlugIns.PsiTherm.Calculation
{
	/// <summary>
	/// The 2D mesh of a thermal bridge detail. The detail fills in its material areas (Edges) and
	/// the boundary edges with their conditions for the psi and the f-value calculation; the mesh
	/// then meshes each area, joins the areas along their borders and builds the heat model.
	/// </summary>
	internal class FemMesh2D : LR
	{
		public FemMesh2D(PsiDetailElement element)
			: base(element)
		{
		}

		/// <summary>
		/// The material areas to mesh.
		/// </summary>
		public List<ForeignRegion> Edges
		{
			get { return ii; }
		}

		/// <summary>
		/// The boundary edges with the conditions of the psi value calculation.
		/// </summary>
		public List<BoundaryColum> BoundaryColums
		{
			get { return il; }
		}

		/// <summary>
		/// The boundary edges with the conditions of the f-value calculation.
		/// </summary>
		public List<BoundaryColum> AdiabatBoundaryColums
		{
			get { return im; }
		}

		/// <summary>
		/// Tells the listeners of the mesh events how far the work is.
		/// </summary>
		public void ReportProgress(string message, object data)
		{
			V(message, data);
		}

		/// <summary>
		/// Drops the areas, elements, nodes and boundary edges.
		/// </summary>
		public void Release()
		{
			V();
			il.Clear();
			im.Clear();
		}

		/// <summary>
		/// Every area that is not a hole needs a conductivity. Each area is then meshed on its own
		/// with the element size of its material; cells without area (a grid row that the contour
		/// snap flattened) are dropped, as splitting them would pair edges twice. False when an
		/// area has no conductivity or no element comes out.
		/// </summary>
		public bool ValidateMaterials()
		{
			// The meshing tolerances; the heat model assembly resets its own one.
			LR.V(LR.iv);
			ij.Clear();
			ik.Clear();
			double scale = ia.PsiProps.GetElementScale();
			foreach (ForeignRegion region in ii)
			{
				// Lambda and LambdaY are the material's conductivity, or the two directions of an
				// orthotropic area.
				if (!region.SuperElement.IsHole && Math.Min(region.SuperElement.Lambda, region.SuperElement.LambdaY) <= 0.0)
				{
					V("Material without conductivity", region.Owner);
					return false;
				}
				double size = region.GetElementSize(scale);
				region.ElementSize = new Vector2(size, size);
				// The smallest element keeps the third of the element size that the region's
				// defaults have (0.1 and 0.0333).
				region.MinElementSize = size / 3.0;
				region.CreateEdges(ij);
				region.ConnectEdges();
			}
			asw();
			K();
			return ij.Count > 0;
		}

		/// <summary>
		/// Merges the nodes of neighbouring areas that lie close together along their common
		/// border and removes the short edges this leaves.
		/// </summary>
		public bool OptimizeTopology()
		{
			try
			{
				BL();
				LL();
				AL();
				asw();
				K();
				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return false;
			}
		}

		/// <summary>
		/// Joins the meshed areas into one net: elements are split where a node of the neighbour
		/// area lies on their border, the border edges are paired, long elements are refined and
		/// the nodes smoothed. In module mode the elements are kept as the module's fixed elements.
		/// </summary>
		public void GenerateNet()
		{
			List<WM> openEdges;
			List<XR> connectors;
			bool failed;
			PrepareRegions();
			JoinBorders(out openEdges, out connectors);
			SetupBorderElements(connectors, out failed);
			if (failed)
			{
				V("Border elements not joined", connectors);
			}
			PairOpenEdges(openEdges);
			K();
			bool smoothed = asz();
			K();
			H();
		}

		/// <summary>
		/// Builds the heat model of the numbered net and links every node with the edges that start
		/// at it and with an element it belongs to, which the refinement probes read.
		/// </summary>
		public override HeatConduction2D P(eMeshCalcType mode, bool setBoundaries, out List<WM> openEdges, BackgroundWorker worker = null, DoWorkEventArgs workArgs = null)
		{
			HeatConduction2D heat = base.P(mode, setBoundaries, out openEdges, worker, workArgs);
			foreach (KM element in ij)
			{
				foreach (WM edge in element.hm)
				{
					edge.hc.L(edge);
					edge.hc.Tag = element;
				}
			}
			return heat;
		}

		/// <summary>
		/// Marks (T1) the nodes of the elements whose node temperatures (T) spread more than limit
		/// and more than factor times the mean spread, and splits the elements at marked nodes.
		/// Returns the number of split edges.
		/// </summary>
		public int RefineProbeForTempRec(double factor, double limit)
		{
			double[] spread = new double[ij.Count];
			double mean = 0.0;
			for (int i = 0; i < ij.Count; i++)
			{
				double tMin = double.MaxValue;
				double tMax = double.MinValue;
				foreach (WM edge in ij[i].hm)
				{
					tMin = Math.Min(tMin, edge.hc.T);
					tMax = Math.Max(tMax, edge.hc.T);
				}
				spread[i] = tMax - tMin;
				mean += spread[i];
			}
			if (ij.Count > 0)
			{
				mean /= ij.Count;
			}
			for (int i = 0; i < ij.Count; i++)
			{
				if (spread[i] > limit && spread[i] > factor * mean)
				{
					foreach (WM edge in ij[i].hm)
					{
						edge.hc.T1 = 1.0;
					}
				}
			}
			return RefineMarkedElements(int.MaxValue, int.MaxValue);
		}

		/// <summary>
		/// Marks (T1) the nodes whose gradient value (T) is above share of the largest one and above
		/// factor times the mean one, and splits the elements at marked nodes while the net stays
		/// below maxNodes and no element is split more than maxRefinesPerElement times. Returns the
		/// number of split edges.
		/// </summary>
		public int RefineProbeForGradRec(double factor, double share, int maxNodes, int maxRefinesPerElement)
		{
			double tMax = 0.0;
			double mean = 0.0;
			int count = 0;
			foreach (MeshNode node in ik)
			{
				tMax = Math.Max(tMax, node.T);
				if (node.T > 0.0)
				{
					mean += node.T;
					count++;
				}
			}
			if (count > 0)
			{
				mean /= count;
			}
			foreach (MeshNode node in ik)
			{
				if (node.T > share * tMax && node.T > factor * mean)
				{
					node.T1 = 1.0;
				}
			}
			return RefineMarkedElements(maxNodes - ik.Count, maxRefinesPerElement);
		}

		/// <summary>
		/// Halves up to maxElements elements with a marked node at their longest edge (elements
		/// split maxRefines times are left) and joins the net again.
		/// </summary>
		private int RefineMarkedElements(int maxElements, int maxRefines)
		{
			List<KM> marked = new List<KM>();
			foreach (KM element in ij)
			{
				if (marked.Count >= maxElements)
				{
					break;
				}
				foreach (WM edge in element.hm)
				{
					if (edge.hc.T1 > 0.0)
					{
						// A whole grid cell is refined only when it is handled like a part.
						element.ho = true;
						marked.Add(element);
						break;
					}
				}
			}
			List<KM> parts = new List<KM>(marked);
			int count = LR.V(parts, true, 0.0, maxRefines);
			foreach (KM element in marked)
			{
				ij.Remove(element);
			}
			ij.AddRange(parts);
			// A neighbour that was not split still points at the edge of the replaced element:
			// that link is dropped, so the join below sees the edge as open and splits the
			// neighbour at the new node.
			HashSet<KM> net = new HashSet<KM>(ij);
			foreach (KM element in ij)
			{
				foreach (WM edge in element.hm)
				{
					if (edge.hf != null && !net.Contains(edge.hf.he))
					{
						edge.hf = null;
					}
				}
			}
			List<WM> openEdges;
			List<XR> connectors;
			bool failed;
			JoinBorders(out openEdges, out connectors);
			SetupBorderElements(connectors, out failed);
			PairOpenEdges(openEdges);
			K();
			return count;
		}

		/// <summary>
		/// The FEM heat model of the net with the boundary conditions of the given calculation.
		/// </summary>
		public HeatConduction2D CreateFemHeat(eMeshCalcType type, BackgroundWorker worker, DoWorkEventArgs e)
		{
			return P(type, worker, e);
		}

		/// <summary>
		/// The finite volume heat model of the net, where the mesh makes one.
		/// </summary>
		public IFvmHeat2D CreateFvmHeat(eMeshCalcType type)
		{
			return U(type);
		}
	}
}
