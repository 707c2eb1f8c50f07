using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using DraraLio.Fem2DHeat;
using DraraLio.Fem2DHeat.Plot;
using DraraLio.FemMath;
using DraraLio.FemTopology;

namespace DraraLio
{
	/// <summary>
	/// Steady 2D heat conduction on linear triangles. The caller feeds nodes, materials,
	/// elements and boundary segments (ExternStep001..004), solves (ExternStep005) and reads the
	/// temperatures, the boundary heat flows and the plots.
	/// </summary>
	[Serializable]
	public class HeatConduction2D : FemBaseStructure
	{
		[Flags]
		public enum eMaterialInfoFlags : long
		{
			Modul = 1,
		}

		/// <summary>
		/// One boundary segment: the boundary it belongs to, its two nodes, its type, the
		/// surrounding temperature or the heat flux density, and the surface resistance.
		/// </summary>
		[Serializable]
		private class BoundarySegment
		{
			internal int boundary;
			internal int node1;
			internal int node2;
			internal int typ;
			internal double value;
			internal double rs;
		}

		/// <summary>
		/// Surface resistances below this are taken as this (a practically fixed temperature).
		/// </summary>
		private const double MinSurfaceResistance = 1e-6;

		private StiffnessMatrixBase.SolverType solveType;
		private double[] nodeX = new double[1];
		private double[] nodeY = new double[1];
		private double[] lamX = new double[1];
		private double[] lamY = new double[1];
		private long[] matFlags = new long[1];
		private FemElementTable elements = new FemElementTable(0);
		private List<BoundarySegment> boundaries = new List<BoundarySegment>();
		[NonSerialized]
		private FemVector temperatures;
		private double totalHeatFlowBase;

		public HeatConduction2D(StiffnessMatrixBase.SolverType solveType)
		{
			this.solveType = solveType;
		}

		public HeatConduction2D(StiffnessMatrixBase.SolverType solveType, BackgroundWorker worker, DoWorkEventArgs doWorkEvent)
			: base(worker, doWorkEvent)
		{
			this.solveType = solveType;
		}

		public StiffnessMatrixBase.SolverType SolveType
		{
			get { return solveType; }
		}

		public override int CntNodes
		{
			get { return nodeX.Length - 1; }
		}

		public override int CntElements
		{
			get { return elements.CntElements; }
		}

		/// <summary>
		/// Heat flow of the reference calculation, kept by the caller.
		/// </summary>
		public double TotalHeatFlowBase
		{
			get { return totalHeatFlowBase; }
			set { totalHeatFlowBase = value; }
		}

		public void ExternStep001_Init(int cntNodes, int cntElements, int cntMaterials, int cntBoundarySegments)
		{
			nodeX = new double[cntNodes + 1];
			nodeY = new double[cntNodes + 1];
			lamX = new double[cntMaterials + 1];
			lamY = new double[cntMaterials + 1];
			matFlags = new long[cntMaterials + 1];
			elements = new FemElementTable(cntElements);
			boundaries = new List<BoundarySegment>(cntBoundarySegments);
			temperatures = null;
		}

		/// <summary>
		/// Drops all boundary segments, so that new ones can be set on the same mesh.
		/// </summary>
		public void ExternStep001_InitBoundaryTable()
		{
			boundaries = new List<BoundarySegment>();
			temperatures = null;
		}

		public void ExternStep002_SetNodeCoord(int i, double x, double y)
		{
			nodeX[i] = x;
			nodeY[i] = y;
		}

		public void ExternStep003_SetMaterial(int i, double lambda, long flags)
		{
			ExternStep003_SetMaterial(i, lambda, lambda, flags);
		}

		public void ExternStep003_SetMaterial(int i, double lambdaX, double lambdaY, long flags)
		{
			lamX[i] = lambdaX;
			lamY[i] = lambdaY;
			matFlags[i] = flags;
		}

		public void ExternStep004_SetElement(int i, int node1, int node2, int node3, int material, bool active)
		{
			elements[i] = new EleHeatTriangle3(node1, node2, node3, material, active);
		}

		/// <summary>
		/// Segment i (1-based) of boundary "boundary" between two nodes. Types Temperature and
		/// fvalue02_Flow take the surrounding temperature as value and the surface resistance rs;
		/// the other types take value as the heat flux density into the body (W/m2).
		/// </summary>
		public void ExternStep004_SetBoundary(int i, int boundary, int node1, int node2, int typ, double value, double rs)
		{
			while (boundaries.Count < i)
			{
				boundaries.Add(null);
			}
			boundaries[i - 1] = new BoundarySegment { boundary = boundary, node1 = node1, node2 = node2, typ = typ, value = value, rs = rs };
		}

		private static bool HasSurroundingTemperature(int typ)
		{
			return typ == BCType.Temperature || typ == BCType.fvalue02_Flow;
		}

		private double SegmentLength(BoundarySegment s)
		{
			double dx = nodeX[s.node2] - nodeX[s.node1];
			double dy = nodeY[s.node2] - nodeY[s.node1];
			return Math.Sqrt(dx * dx + dy * dy);
		}

		private EleHeatTriangle3 Element(int i, double[] x, double[] y)
		{
			EleHeatTriangle3 ele = (EleHeatTriangle3)elements[i];
			for (int k = 0; k < 3; k++)
			{
				x[k] = nodeX[ele.Nodes[k]];
				y[k] = nodeY[ele.Nodes[k]];
			}
			return ele;
		}

		/// <summary>
		/// Assembles and solves the system; false (with Exception set) when it fails or is
		/// cancelled.
		/// </summary>
		public bool ExternStep005_Solve()
		{
			excepion = null;
			temperatures = null;
			try
			{
				int n = CntNodes;
				StiffnessMatrixBase matrix;
				switch (solveType)
				{
				case StiffnessMatrixBase.SolverType.SkylineMatrix:
				case StiffnessMatrixBase.SolverType.SLICHOLESKY:
				case StiffnessMatrixBase.SolverType.DIRECT:
					matrix = new StiffnessMatrixSkyline();
					break;
				case StiffnessMatrixBase.SolverType.solv_dynamicLineMatrixCGIte:
					matrix = new StiffnessMatrixSLI();
					break;
				case StiffnessMatrixBase.SolverType.solv_CGIte_with_precondition:
					matrix = new StiffnessMatrixSparse();
					break;
				default:
					matrix = new StiffnessMatrixDIC();
					break;
				}
				matrix.Worker = worker;
				matrix.e_ = doWorkEvent;
				matrix.Init(n, n);
				FemVector rhs = new FemVector(n);
				ReportStatus("Equation", this);
				double[] x = new double[3];
				double[] y = new double[3];
				for (int i = 1; i <= CntElements; i++)
				{
					if (i % 1000 == 0)
					{
						StopIfCancelByUser();
					}
					EleHeatTriangle3 ele = Element(i, x, y);
					double[,] k = ele.Stiffness(x, y, lamX[ele.MatInd], lamY[ele.MatInd]);
					for (int a = 0; a < 3; a++)
					{
						for (int b = 0; b < 3; b++)
						{
							int r = ele.Nodes[a];
							int c = ele.Nodes[b];
							matrix[r, c] = matrix[r, c] + k[a, b];
						}
					}
				}
				foreach (BoundarySegment s in boundaries)
				{
					if (s == null)
					{
						continue;
					}
					double len = SegmentLength(s);
					if (HasSurroundingTemperature(s.typ))
					{
						// Robin condition h (T_s - T) with h = 1/Rs, consistent over the segment.
						double h = 1.0 / Math.Max(s.rs, MinSurfaceResistance);
						double d = h * len / 3.0;
						double o = h * len / 6.0;
						matrix[s.node1, s.node1] = matrix[s.node1, s.node1] + d;
						matrix[s.node2, s.node2] = matrix[s.node2, s.node2] + d;
						matrix[s.node1, s.node2] = matrix[s.node1, s.node2] + o;
						matrix[s.node2, s.node1] = matrix[s.node2, s.node1] + o;
						rhs[s.node1] += h * s.value * len / 2.0;
						rhs[s.node2] += h * s.value * len / 2.0;
					}
					else
					{
						rhs[s.node1] += s.value * len / 2.0;
						rhs[s.node2] += s.value * len / 2.0;
					}
				}
				ReportStatus("Solving", this);
				FemVector t = new FemVector(n);
				int result;
				if (matrix is StiffnessMatrixSkyline)
				{
					result = ((StiffnessMatrixSkyline)matrix).SolveDirect(t, rhs);
				}
				else if (matrix is StiffnessMatrixSLI)
				{
					result = matrix.CGIteVektor(t, rhs, 1e-10, Math.Max(10000, 2 * n));
				}
				else
				{
					result = matrix.CGP_solver(t, rhs, 1e-10, Math.Max(10000, 2 * n));
				}
				if (result < 0)
				{
					throw new InvalidOperationException("The equation system of the heat conduction model is singular.");
				}
				temperatures = t;
				return true;
			}
			catch (Exception ex)
			{
				excepion = ex;
				return false;
			}
		}

		public double GetTemperature(int node)
		{
			return temperatures[node];
		}

		public FemVector Extern_GetCoordinate(int node)
		{
			return new FemVector(nodeX[node], nodeY[node]);
		}

		/// <summary>
		/// One entry per boundary number (1..highest used) with its heat flow into the body (W/m),
		/// its length and its coldest node.
		/// </summary>
		public List<BoundaryFlowEntry> CalcBoundaryFlowList()
		{
			List<BoundaryFlowEntry> list = new List<BoundaryFlowEntry>();
			foreach (BoundarySegment s in boundaries)
			{
				if (s == null)
				{
					continue;
				}
				while (list.Count < s.boundary)
				{
					list.Add(null);
				}
				BoundaryFlowEntry entry = list[s.boundary - 1];
				if (entry == null)
				{
					entry = new BoundaryFlowEntry(s.boundary, s.typ, HasSurroundingTemperature(s.typ) ? s.value : 0.0, s.rs);
					list[s.boundary - 1] = entry;
				}
				double len = SegmentLength(s);
				entry.len += len;
				if (temperatures == null)
				{
					continue;
				}
				double t1 = temperatures[s.node1];
				double t2 = temperatures[s.node2];
				if (HasSurroundingTemperature(s.typ))
				{
					double h = 1.0 / Math.Max(s.rs, MinSurfaceResistance);
					entry.q += h * len * (s.value - (t1 + t2) / 2.0);
				}
				else
				{
					entry.q += s.value * len;
				}
				if (t1 < entry.minFaceTemp)
				{
					entry.minFaceTemp = t1;
					entry.minFaceTempNode = s.node1;
				}
				if (t2 < entry.minFaceTemp)
				{
					entry.minFaceTemp = t2;
					entry.minFaceTempNode = s.node2;
				}
			}
			list.RemoveAll(e => e == null);
			return list;
		}

		/// <summary>
		/// Heat flow through the body (W/m): the sum of the flows entering it.
		/// </summary>
		public double HeatFlowPerMeter
		{
			get
			{
				double sum = 0.0;
				foreach (BoundaryFlowEntry entry in CalcBoundaryFlowList())
				{
					if (entry.q > 0.0)
					{
						sum += entry.q;
					}
				}
				return sum;
			}
		}

		/// <summary>
		/// Sets the temperature range, its colour scale and the extent of a plot from its nodes.
		/// </summary>
		internal static void SetPlotRange(PlotElementList plot)
		{
			float minT = float.MaxValue, maxT = float.MinValue;
			float minX = float.MaxValue, maxX = float.MinValue, minY = float.MaxValue, maxY = float.MinValue;
			foreach (PlotElementBase e in plot.EleList)
			{
				foreach (HeatNode node in e.nodes)
				{
					minT = Math.Min(minT, node.temperature);
					maxT = Math.Max(maxT, node.temperature);
					minX = Math.Min(minX, node.X);
					maxX = Math.Max(maxX, node.X);
					minY = Math.Min(minY, node.Y);
					maxY = Math.Max(maxY, node.Y);
				}
			}
			if (minT > maxT)
			{
				return;
			}
			plot.minT = minT;
			plot.maxT = maxT;
			plot.scaleT = maxT - minT > 1e-9f ? PlotManager.ColorSteps / (maxT - minT) : 1f;
			plot.minX = minX;
			plot.minY = minY;
			plot.sizeX = maxX - minX;
			plot.sizeY = maxY - minY;
		}

		/// <summary>
		/// The solved temperatures as a plot of the active elements, with isotherms every
		/// atStepDistance kelvin (none for 0) and at the fixed temperatures.
		/// </summary>
		public PlotElementList GetSolutionToDraw(float atStepDistance, float[] fixTemperatures)
		{
			if (temperatures == null)
			{
				return null;
			}
			HeatNode[] plotNodes = new HeatNode[CntNodes + 1];
			for (int i = 1; i <= CntNodes; i++)
			{
				plotNodes[i] = new HeatNode((float)nodeX[i], (float)nodeY[i], (float)temperatures[i]);
			}
			PlotList<PlotElementBase> eleList = new PlotList<PlotElementBase>();
			double[] x = new double[3];
			double[] y = new double[3];
			double[] t = new double[3];
			for (int i = 1; i <= CntElements; i++)
			{
				EleHeatTriangle3 ele = Element(i, x, y);
				if (!ele.Active)
				{
					continue;
				}
				for (int k = 0; k < 3; k++)
				{
					t[k] = temperatures[ele.Nodes[k]];
				}
				FemVector flux = ele.HeatFlux(x, y, t, lamX[ele.MatInd], lamY[ele.MatInd]);
				eleList.Add(new PlotTriangleElement(plotNodes[ele.Nodes[0]], plotNodes[ele.Nodes[1]], plotNodes[ele.Nodes[2]], flux));
			}
			PlotElementList plot = new PlotElementList(eleList);
			SetPlotRange(plot);
			if (atStepDistance > 0f)
			{
				plot.CalcIsoThermes(atStepDistance, fixTemperatures);
			}
			return plot;
		}

		/// <summary>
		/// A plot of the heat flux density over the triangles of a temperature plot: each node
		/// carries the mean flux density of its triangles.
		/// </summary>
		public PlotHeatFlow GetFlowGetSolutionToDraw(PlotElementList temperaturePlot)
		{
			if (temperaturePlot == null)
			{
				return null;
			}
			Dictionary<HeatNode, double[]> sums = new Dictionary<HeatNode, double[]>();
			foreach (PlotElementBase e in temperaturePlot.EleList)
			{
				PlotTriangleElement tri = e as PlotTriangleElement;
				if (tri == null || tri.normalTempVector == null)
				{
					continue;
				}
				double q = Math.Sqrt(tri.normalTempVector.X * tri.normalTempVector.X + tri.normalTempVector.Y * tri.normalTempVector.Y);
				foreach (HeatNode node in tri.nodes)
				{
					double[] s;
					if (!sums.TryGetValue(node, out s))
					{
						s = new double[2];
						sums[node] = s;
					}
					s[0] += q;
					s[1] += 1.0;
				}
			}
			Dictionary<HeatNode, HeatNode> flowNodes = new Dictionary<HeatNode, HeatNode>();
			foreach (KeyValuePair<HeatNode, double[]> kv in sums)
			{
				flowNodes[kv.Key] = new HeatNode(kv.Key.X, kv.Key.Y, (float)(kv.Value[0] / kv.Value[1]));
			}
			PlotList<PlotElementBase> eleList = new PlotList<PlotElementBase>();
			foreach (PlotElementBase e in temperaturePlot.EleList)
			{
				PlotTriangleElement tri = e as PlotTriangleElement;
				if (tri == null || tri.normalTempVector == null)
				{
					continue;
				}
				eleList.Add(new PlotTriangleElement(flowNodes[tri.nodes[0]], flowNodes[tri.nodes[1]], flowNodes[tri.nodes[2]], tri.normalTempVector));
			}
			PlotHeatFlow flow = new PlotHeatFlow(eleList);
			SetPlotRange(flow);
			return flow;
		}

		/// <summary>
		/// A new model with the same nodes, materials and elements, without boundaries and
		/// results.
		/// </summary>
		public HeatConduction2D CloneTopologie()
		{
			HeatConduction2D clone = new HeatConduction2D(solveType, worker, doWorkEvent);
			clone.nodeX = (double[])nodeX.Clone();
			clone.nodeY = (double[])nodeY.Clone();
			clone.lamX = (double[])lamX.Clone();
			clone.lamY = (double[])lamY.Clone();
			clone.matFlags = (long[])matFlags.Clone();
			clone.elements = (FemElementTable)elements.Clone();
			return clone;
		}

		/// <summary>
		/// Every triangle split into four at its edge midpoints.
		/// </summary>
		public HeatConduction2D CreateRefinedNetE4()
		{
			return CreateRefinedNet(i => true);
		}

		/// <summary>
		/// Triangles whose temperature difference exceeds factor times the mean one are split.
		/// </summary>
		public HeatConduction2D CreateRefinedNetOnTemperature(double factor)
		{
			return CreateRefinedNetOnCriterion(factor, (ele, x, y, t) => Math.Max(t[0], Math.Max(t[1], t[2])) - Math.Min(t[0], Math.Min(t[1], t[2])));
		}

		/// <summary>
		/// Triangles whose heat flow (flux density times size) exceeds factor times the mean one
		/// are split.
		/// </summary>
		public HeatConduction2D CreateRefinedNetOnHeartFlow(double factor)
		{
			return CreateRefinedNetOnCriterion(factor, (ele, x, y, t) =>
			{
				FemVector q = ele.HeatFlux(x, y, t, lamX[ele.MatInd], lamY[ele.MatInd]);
				double twoA = Math.Abs(EleHeatTriangle3.Derivatives(x, y, new double[3], new double[3]));
				return Math.Sqrt(q.X * q.X + q.Y * q.Y) * Math.Sqrt(twoA / 2.0);
			});
		}

		private HeatConduction2D CreateRefinedNetOnCriterion(double factor, Func<EleHeatTriangle3, double[], double[], double[], double> criterion)
		{
			// Without a solution every triangle is split.
			if (temperatures == null || CntElements == 0)
			{
				return CreateRefinedNetE4();
			}
			double[] values = new double[CntElements + 1];
			double mean = 0.0;
			double[] x = new double[3];
			double[] y = new double[3];
			double[] t = new double[3];
			for (int i = 1; i <= CntElements; i++)
			{
				EleHeatTriangle3 ele = Element(i, x, y);
				for (int k = 0; k < 3; k++)
				{
					t[k] = temperatures[ele.Nodes[k]];
				}
				values[i] = criterion(ele, x, y, t);
				mean += values[i];
			}
			mean /= CntElements;
			return CreateRefinedNet(i => values[i] > factor * mean);
		}

		private static long EdgeKey(int a, int b)
		{
			return a < b ? ((long)a << 32) | (uint)b : ((long)b << 32) | (uint)a;
		}

		/// <summary>
		/// Splits the marked triangles into four and their neighbours along the split edges into
		/// two or three, so the mesh stays conforming; boundary segments on split edges are halved.
		/// </summary>
		private HeatConduction2D CreateRefinedNet(Func<int, bool> marked)
		{
			HashSet<long> splitEdges = new HashSet<long>();
			for (int i = 1; i <= CntElements; i++)
			{
				if (!marked(i))
				{
					continue;
				}
				int[] nd = elements[i].Nodes;
				for (int k = 0; k < 3; k++)
				{
					splitEdges.Add(EdgeKey(nd[k], nd[(k + 1) % 3]));
				}
			}
			List<double> xs = new List<double>(nodeX);
			List<double> ys = new List<double>(nodeY);
			Dictionary<long, int> midpoints = new Dictionary<long, int>();
			Func<int, int, int> mid = (a, b) =>
			{
				long key = EdgeKey(a, b);
				int m;
				if (!midpoints.TryGetValue(key, out m))
				{
					xs.Add((nodeX[a] + nodeX[b]) / 2.0);
					ys.Add((nodeY[a] + nodeY[b]) / 2.0);
					m = xs.Count - 1;
					midpoints[key] = m;
				}
				return m;
			};
			List<EleHeatTriangle3> newElements = new List<EleHeatTriangle3>();
			for (int i = 1; i <= CntElements; i++)
			{
				EleHeatTriangle3 ele = (EleHeatTriangle3)elements[i];
				int[] nd = ele.Nodes;
				bool[] split = new bool[3];
				int cnt = 0;
				for (int k = 0; k < 3; k++)
				{
					split[k] = splitEdges.Contains(EdgeKey(nd[k], nd[(k + 1) % 3]));
					if (split[k])
					{
						cnt++;
					}
				}
				int mat = ele.MatInd;
				bool act = ele.Active;
				if (cnt == 0)
				{
					newElements.Add(ele);
				}
				else if (cnt == 3)
				{
					int m01 = mid(nd[0], nd[1]), m12 = mid(nd[1], nd[2]), m20 = mid(nd[2], nd[0]);
					newElements.Add(new EleHeatTriangle3(nd[0], m01, m20, mat, act));
					newElements.Add(new EleHeatTriangle3(m01, nd[1], m12, mat, act));
					newElements.Add(new EleHeatTriangle3(m20, m12, nd[2], mat, act));
					newElements.Add(new EleHeatTriangle3(m01, m12, m20, mat, act));
				}
				else if (cnt == 1)
				{
					int k = split[0] ? 0 : (split[1] ? 1 : 2);
					int p0 = nd[k], p1 = nd[(k + 1) % 3], p2 = nd[(k + 2) % 3];
					int m = mid(p0, p1);
					newElements.Add(new EleHeatTriangle3(p0, m, p2, mat, act));
					newElements.Add(new EleHeatTriangle3(m, p1, p2, mat, act));
				}
				else
				{
					// The edge p0-p1 stays; p1-p2 and p2-p0 are split.
					int k = !split[0] ? 0 : (!split[1] ? 1 : 2);
					int p0 = nd[k], p1 = nd[(k + 1) % 3], p2 = nd[(k + 2) % 3];
					int m12 = mid(p1, p2), m20 = mid(p2, p0);
					newElements.Add(new EleHeatTriangle3(m12, p2, m20, mat, act));
					newElements.Add(new EleHeatTriangle3(p0, p1, m12, mat, act));
					newElements.Add(new EleHeatTriangle3(p0, m12, m20, mat, act));
				}
			}
			HeatConduction2D refined = new HeatConduction2D(solveType, worker, doWorkEvent);
			refined.nodeX = xs.ToArray();
			refined.nodeY = ys.ToArray();
			refined.lamX = (double[])lamX.Clone();
			refined.lamY = (double[])lamY.Clone();
			refined.matFlags = (long[])matFlags.Clone();
			refined.elements = new FemElementTable(newElements.Count);
			for (int i = 0; i < newElements.Count; i++)
			{
				refined.elements[i + 1] = newElements[i];
			}
			foreach (BoundarySegment s in boundaries)
			{
				if (s == null)
				{
					continue;
				}
				int m;
				if (midpoints.TryGetValue(EdgeKey(s.node1, s.node2), out m))
				{
					refined.boundaries.Add(new BoundarySegment { boundary = s.boundary, node1 = s.node1, node2 = m, typ = s.typ, value = s.value, rs = s.rs });
					refined.boundaries.Add(new BoundarySegment { boundary = s.boundary, node1 = m, node2 = s.node2, typ = s.typ, value = s.value, rs = s.rs });
				}
				else
				{
					refined.boundaries.Add(s);
				}
			}
			refined.totalHeatFlowBase = totalHeatFlowBase;
			return refined;
		}

		/// <summary>
		/// Writes the nodes (coordinates, temperature), the elements and the boundary flows as text.
		/// </summary>
		public bool WriteToFile(string fileName)
		{
			try
			{
				using (StreamWriter sw = new StreamWriter(fileName))
				{
					CultureInfo c = CultureInfo.InvariantCulture;
					sw.WriteLine(string.Format(c, "NODES {0}", CntNodes));
					for (int i = 1; i <= CntNodes; i++)
					{
						sw.WriteLine(string.Format(c, "{0} {1} {2} {3}", i, nodeX[i], nodeY[i], temperatures != null ? temperatures[i] : double.NaN));
					}
					sw.WriteLine(string.Format(c, "ELEMENTS {0}", CntElements));
					for (int i = 1; i <= CntElements; i++)
					{
						int[] nd = elements[i].Nodes;
						sw.WriteLine(string.Format(c, "{0} {1} {2} {3} {4}", i, elements[i].MatInd, nd[0], nd[1], nd[2]));
					}
					List<BoundaryFlowEntry> flows = CalcBoundaryFlowList();
					sw.WriteLine(string.Format(c, "BOUNDARIES {0}", flows.Count));
					foreach (BoundaryFlowEntry f in flows)
					{
						sw.WriteLine(string.Format(c, "{0} {1} {2} {3} {4} {5}", f.sec, f.typ, f.q, f.len, f.tem, f.rs));
					}
				}
				return true;
			}
			catch (Exception ex)
			{
				excepion = ex;
				return false;
			}
		}
	}
}
