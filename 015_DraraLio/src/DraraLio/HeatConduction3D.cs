/*
 * Builds and solves a three-dimensional heat-conduction finite-element model. Coordinates (bz),
 * elements (ca) and materials (cb) come from the Set methods or from text files read by YO or IO,
 * and cc holds the boundary entries. AssembleSystem zeroes bv, bw and bx, then calls U on each
 * element and Set_Bc on each boundary entry. Solve allocates these per call, assembles, runs bv.L
 * and derives per-section boundary results, which WriteResults writes out. Public entry points
 * store exceptions in excepion and return false, and file methods restore the thread culture in
 * finally.
 */
using A;
using DraraLio.Fem3DHeat;
using DraraLio.FemMath;
using DraraLio.FemTopology;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Runtime.Serialization;
using System.Threading;
using System.Windows.Forms;

namespace DraraLio
{
	[Serializable]
	public class HeatConduction3D : FemBaseStructure, ISerializable
	{
		/// <summary>
		/// Per-section boundary results, set by Solve or lazily by GetBoundaryFlowEntry3D;
		/// WriteResults needs it set.
		/// </summary>
		private List<BoundaryFlowEntry3D> boundaryFlowList;

		/// <summary>
		/// Input path set by ReadFromPsiTherm3D or WriteResults(string); output paths are derived
		/// from it by substring replacement.
		/// </summary>
		private string srcfilename = "";

		public HeatConduction3D()
		{
			bt = 4;
			bu = 1;
			U = 3;
		}

		public HeatConduction3D(BackgroundWorker worker, DoWorkEventArgs doWorkEvent)
			: base(worker, doWorkEvent)
		{
		}

		protected HeatConduction3D(SerializationInfo info, StreamingContext context)
		{
		}

		~HeatConduction3D()
		{
			bv = null;
			bw = null;
		}

		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
		}

		/// <summary>
		/// Zeroes bv, bw and bx, so all three must already be allocated to the node count. It then
		/// calls U on elements 1..CntElements and, when includeHBC is true, Set_Bc on every
		/// boundary entry. A progress marker is written every 10000 elements, with a new line after
		/// 60 markers. Example: with 25000 elements, markers appear at elements 10000 and 20000.
		/// </summary>
		private bool AssembleSystem(bool includeHBC)
		{
			bv.fill_zero();
			bw.fill_zero();
			bx.fill_zero();
			F();
			this.L(StringTable.Get(3603));
			int iFem = 1;
			bool lineFull = false;
			int lineWidth = 60;
			int elementStep = 10000;
			int boundaryStep = 10;
			int step = elementStep;
			int column = lineWidth;
			for (int i = 1; i <= ca.CntElements; i++)
			{
				if (i % 25 == 0)
				{
					base.L();
				}
				if (iFem % elementStep == 0)
				{
					lineFull = column >= lineWidth;
					if (lineFull)
					{
						Writeln("");
						column = 0;
					}
					Write(StringTable.Get(3976));
					column++;
				}
				ca[i].U(this);
				iFem++;
			}
			if (includeHBC)
			{
				for (int i = 1; i <= cc.L; i++)
				{
					GK boundary = cc[i];
					if (i % 25 == 0)
					{
						base.L();
					}
					// JK.V entries get a marker every 10 entries, others every 10000. When the
					// kind changes, iFem jumps to the new step, so the first entry of the new kind
					// prints a marker; e.g. the first JK.V entry sets iFem to 10, and 10 % 10 is
					// 0.
					if (boundary.F == JK.V)
					{
						if (step != boundaryStep)
						{
							iFem = boundaryStep;
						}
						step = boundaryStep;
					}
					else
					{
						if (step != elementStep)
						{
							iFem = elementStep;
						}
						step = elementStep;
					}
					if (iFem % step == 0)
					{
						lineFull = column >= lineWidth;
						if (lineFull)
						{
							Writeln("");
							column = 0;
						}
						column++;
						// On a line of JK.V markers, the first marker uses the element marker text
						// and later ones use a different text.
						if (step == boundaryStep && column > 1)
						{
							Write(StringTable.Get(3979));
						}
						else
						{
							Write(StringTable.Get(3976));
						}
					}
					boundary.Set_Bc(this);
					iFem++;
				}
				// Closes the marker line after many boundary entries, unless the last marker check
				// had just begun a fresh line.
				if (cc.L >= elementStep && !lineFull)
				{
					Writeln("");
				}
			}
			this.L(StringTable.Get(3729));
			return true;
		}

		public void SetCountCoordinates(int n)
		{
			// Replaces the whole coordinate table with three columns per node, dropping any
			// coordinates already set.
			bz = new FemCoordinateTable(3, n);
		}

		public void SetCoordinate(int i, double x, double y, double z)
		{
			bz[i, 1] = x;
			bz[i, 2] = y;
			bz[i, 3] = z;
		}

		public void SetCountElements(int n)
		{
			// Replaces the element table; call this before SetElement.
			ca = new FemElementTable(n);
		}

		public void SetElement(int i, string eleCode)
		{
			// Splits on single spaces. Doubled spaces therefore produce empty fields, which shift
			// positions or make Convert.ToInt32 throw FormatException.
			string[] parts = eleCode.Split(' ');
			ca[i] = CreateElement(parts);
		}

		public void SetCountMaterial(int n)
		{
			cb.L(n);
		}

		public void SetMaterial(int i, double lamXX, double lamYY, double lamZZ)
		{
			cb.L(i, lamXX, lamYY, lamZZ);
		}

		/// <summary>
		/// Exactly 10 fields give a tetrahedron with material at [1] and nodes at [2..5]. Otherwise
		/// [1] is a type code: 1 gives a tetrahedron with material [2] and nodes [3..6]; 2 gives an
		/// 8-node prism with material [2] and nodes [3..10]; any other code returns null. Example:
		/// "5 1 2 10 11 12 13" is a tetrahedron of material 2 with nodes 10–13. Each new element is
		/// passed the bz present at creation through P.
		/// </summary>
		internal FemEleBase CreateElement(string[] parts)
		{
			FemEleBase femEleBase = null;
			if (parts.Length == 10)
			{
				int mat = Convert.ToInt32(parts[1]);
				int node1 = Convert.ToInt32(parts[2]);
				int node2 = Convert.ToInt32(parts[3]);
				int node3 = Convert.ToInt32(parts[4]);
				int node4 = Convert.ToInt32(parts[5]);
				EleHeatTetraeder4 eleHeatTetraeder = new EleHeatTetraeder4(node1, node2, node3, node4, mat);
				eleHeatTetraeder.P(bz);
				femEleBase = eleHeatTetraeder;
				return femEleBase;
			}
			switch (Convert.ToInt32(parts[1]))
			{
			case 1:
			{
				int mat = Convert.ToInt32(parts[2]);
				int node1 = Convert.ToInt32(parts[3]);
				int node2 = Convert.ToInt32(parts[4]);
				int node3 = Convert.ToInt32(parts[5]);
				int node4 = Convert.ToInt32(parts[6]);
				EleHeatTetraeder4 eleHeatTetraeder = new EleHeatTetraeder4(node1, node2, node3, node4, mat);
				eleHeatTetraeder.P(bz);
				femEleBase = eleHeatTetraeder;
				break;
			}
			case 2:
			{
				int mat = Convert.ToInt32(parts[2]);
				int node1 = Convert.ToInt32(parts[3]);
				int node2 = Convert.ToInt32(parts[4]);
				int node3 = Convert.ToInt32(parts[5]);
				int node4 = Convert.ToInt32(parts[6]);
				int node5 = Convert.ToInt32(parts[7]);
				int node6 = Convert.ToInt32(parts[8]);
				int node7 = Convert.ToInt32(parts[9]);
				int node8 = Convert.ToInt32(parts[10]);
				EleHeatPrism8 eleHeatPrism = new EleHeatPrism8(node1, node2, node3, node4, node5, node6, node7, node8, mat);
				eleHeatPrism.P(bz);
				femEleBase = eleHeatPrism;
				break;
			}
			}
			return femEleBase;
		}

		/// <summary>
		/// Starts with P entries, each with sec -1, one per section index. Each FO entry whose L
		/// call returns true adds dc·da to q and da to area of entry dj − 1; e.g. faces with (da,
		/// dc) = (2, 5) and (3, 1) give q = 13 and area = 5. The first contributing face sets sec,
		/// typ (1 for JK.V, 2 for JK.H, 3 for JK.W), rs and tem. Any exception, such as dj outside
		/// 1..P, is stored and yields an empty list.
		/// </summary>
		internal List<BoundaryFlowEntry3D> CalcBoundaryFlowList()
		{
			try
			{
				List<BoundaryFlowEntry3D> list = new List<BoundaryFlowEntry3D>();
				for (int i = 0; i < P; i++)
				{
					list.Add(new BoundaryFlowEntry3D(-1, 0, 0.0, 0.0, 0.0, 0.0));
				}
				double da = 0.0;
				double dc = 0.0;
				double rs = 0.0;
				double tem = 0.0;
				for (int i = 1; i <= cc.L; i++)
				{
					FO boundary = cc[i] as FO;
					if (boundary != null && boundary.L(this, out da, out dc, out rs, out tem))
					{
						BoundaryFlowEntry3D p = list[boundary.dj - 1];
						p.q += dc * da;
						p.area += da;
						if (p.sec < 0)
						{
							switch ((JK)boundary.Type)
							{
							case JK.V:
								p.typ = 1;
								break;
							case JK.H:
								p.typ = 2;
								break;
							case JK.W:
								p.typ = 3;
								break;
							}
							p.sec = boundary.dj;
							p.rs = rs;
							p.tem = tem;
						}
						int[] nodes = boundary.Nodes;
						// Keeps the lowest bw value over the face's nodes and the node that holds
						// it.
						foreach (int node in nodes)
						{
							if (bw[node] < p.minFaceTemp)
							{
								p.minFaceTemp = bw[node];
								p.minFaceTempNode = node;
							}
						}
					}
				}
				return list;
			}
			catch (Exception ex)
			{
				excepion = ex;
				return new List<BoundaryFlowEntry3D>();
			}
		}

		public bool ReadFromFile(string filename)
		{
			CultureInfo currentCulture = Thread.CurrentThread.CurrentCulture;
			try
			{
				ClearGCMemory();
				excepion = null;
				// Parses with a fixed culture named in the string table, ignoring user overrides,
				// so number formats do not follow the machine's regional settings.
				Thread.CurrentThread.CurrentCulture = new CultureInfo(StringTable.Get(401), useUserOverride: false);
				if (!File.Exists(filename))
				{
					throw new Exception(filename + StringTable.Get(3982));
				}
				using (StreamReader sr = File.OpenText(filename))
				{
					new YO(this, sr).L();
				}
				return true;
			}
			catch (Exception ex)
			{
				excepion = ex;
				return false;
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = currentCulture;
			}
		}

		public bool ReadFromPsiTherm3D(string filename)
		{
			CultureInfo currentCulture = Thread.CurrentThread.CurrentCulture;
			try
			{
				ClearGCMemory();
				excepion = null;
				srcfilename = filename;
				Thread.CurrentThread.CurrentCulture = new CultureInfo(StringTable.Get(401), useUserOverride: false);
				// The four part files are named by replacing one substring of filename; if that
				// substring is absent, all four names equal filename.
				string part1File = filename.Replace(StringTable.Get(4015), StringTable.Get(4028));
				string part2File = filename.Replace(StringTable.Get(4015), StringTable.Get(4053));
				string part3File = filename.Replace(StringTable.Get(4015), StringTable.Get(4084));
				string part4File = filename.Replace(StringTable.Get(4015), StringTable.Get(4117));
				// All four files must exist before any of them is read.
				if (!File.Exists(part1File))
				{
					throw new Exception(filename + StringTable.Get(3982));
				}
				if (!File.Exists(part2File))
				{
					throw new Exception(filename + StringTable.Get(3982));
				}
				if (!File.Exists(part3File))
				{
					throw new Exception(filename + StringTable.Get(3982));
				}
				if (!File.Exists(part4File))
				{
					throw new Exception(filename + StringTable.Get(3982));
				}
				L(StringTable.Get(4150));
				// Parts are read in fixed order with IO.F, U, P and V, each from its own file and
				// each with true.
				using (StreamReader sr = File.OpenText(part1File))
				{
					IO reader = new IO(this, sr);
					reader.F(true);
				}
				L(StringTable.Get(4183));
				L(StringTable.Get(4222));
				using (StreamReader sr2 = File.OpenText(part2File))
				{
					IO reader2 = new IO(this, sr2);
					reader2.U(true);
				}
				L(StringTable.Get(4261));
				L(StringTable.Get(4306));
				using (StreamReader sr3 = File.OpenText(part3File))
				{
					IO reader3 = new IO(this, sr3);
					reader3.P(true);
				}
				L(StringTable.Get(4347));
				L(StringTable.Get(4394));
				using (StreamReader sr4 = File.OpenText(part4File))
				{
					IO reader4 = new IO(this, sr4);
					reader4.V(true);
				}
				L(StringTable.Get(4435));
				return true;
			}
			catch (Exception ex)
			{
				// Unlike the other readers, this one also shows the error in a message box.
				MessageBox.Show(ex.Message);
				excepion = ex;
				return false;
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = currentCulture;
			}
		}

		public bool ReadBoundarys(StreamReader sr)
		{
			try
			{
				IO reader = new IO(this, sr);
				reader.V(true);
				return true;
			}
			catch (Exception ex)
			{
				excepion = ex;
				return false;
			}
		}

		/// <summary>
		/// Reads the same four sections as ReadFromPsiTherm3D, in the same order, from one stream,
		/// passing false instead of true.
		/// </summary>
		public bool ReadAll(StreamReader sr)
		{
			try
			{
				IO reader = new IO(this, sr);
				reader.F(false);
				reader.U(false);
				reader.P(false);
				reader.V(false);
				return true;
			}
			catch (Exception ex)
			{
				excepion = ex;
				return false;
			}
		}

		public bool WriteResults(string fileName)
		{
			srcfilename = fileName;
			return WriteResults();
		}

		public bool WriteResults()
		{
			CultureInfo currentCulture = Thread.CurrentThread.CurrentCulture;
			try
			{
				// The output path is srcfilename with the same substring replaced by another. The
				// culture is switched only after the file opens, so it affects formatting alone.
				using (StreamWriter streamWriter = new StreamWriter(srcfilename.Replace(StringTable.Get(4015), StringTable.Get(4515))))
				{
					Thread.CurrentThread.CurrentCulture = new CultureInfo(StringTable.Get(401), useUserOverride: false);
					streamWriter.WriteLine(StringTable.Get(4544));
					streamWriter.WriteLine(bw.Count.ToString());
					streamWriter.WriteLine(StringTable.Get(641));
					for (int node = 1; node <= bw.Count; node++)
					{
						streamWriter.WriteLine(string.Format(StringTable.Get(4593), node, bw[node]));
					}
					streamWriter.WriteLine(StringTable.Get(4608));
					// Needs boundaryFlowList from Solve or GetBoundaryFlowEntry3D. If it is still
					// null, this throws after the temperature lines are written, and the method
					// returns false.
					streamWriter.WriteLine(boundaryFlowList.Count.ToString());
					streamWriter.WriteLine(StringTable.Get(4661));
					for (int section = 1; section <= boundaryFlowList.Count; section++)
					{
						BoundaryFlowEntry3D boundaryFlowEntry3D = boundaryFlowList[section - 1];
						string line = string.Format(StringTable.Get(4791), section, boundaryFlowEntry3D.sec, boundaryFlowEntry3D.typ, boundaryFlowEntry3D.q, boundaryFlowEntry3D.area, boundaryFlowEntry3D.tem, boundaryFlowEntry3D.rs, boundaryFlowEntry3D.minFaceTemp, boundaryFlowEntry3D.minFaceTempNode);
						streamWriter.WriteLine(line);
					}
					streamWriter.Close();
				}
				return true;
			}
			catch (Exception ex)
			{
				excepion = ex;
				return false;
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = currentCulture;
			}
		}

		/// <summary>
		/// Writes the model as a text input deck. It starts with header counts for dimension 3, one
		/// value per node and 8 nodes per element. Then come materials, coordinates, elements,
		/// fixed nodes with their values, and fixed closing lines.
		/// </summary>
		public bool WriteFEAP_Format(string filename)
		{
			CultureInfo currentCulture = Thread.CurrentThread.CurrentCulture;
			try
			{
				using (StreamWriter streamWriter = new StreamWriter(filename))
				{
					Thread.CurrentThread.CurrentCulture = new CultureInfo(StringTable.Get(401), useUserOverride: false);
					NumberFormatInfo numberFormat = Thread.CurrentThread.CurrentCulture.NumberFormat;
					streamWriter.WriteLine(StringTable.Get(4862));
					int cntNodes = bz.CntNodes;
					int cntElements = ca.CntElements;
					int cntMaterials = cb.CntMaterials;
					int dimension = 3;
					int dofPerNode = 1;
					int nodesPerElement = 8;
					string header = string.Format(StringTable.Get(4943), cntNodes, cntElements, cntMaterials, dimension, dofPerNode, nodesPerElement);
					streamWriter.WriteLine(header);
					streamWriter.WriteLine("");
					// NumberDecimalDigits affects only format items that use the culture's default
					// digits: 4 for material lines and 12 for coordinates.
					if (!numberFormat.IsReadOnly)
					{
						numberFormat.NumberDecimalDigits = 4;
					}
					for (int i = 1; i <= cb.CntMaterials; i++)
					{
						// Only lamXX is written per material, with 1.0 as the second value.
						double lambda = cb.lamXX(i);
						streamWriter.WriteLine(StringTable.Get(4996), i);
						streamWriter.WriteLine(StringTable.Get(5013));
						streamWriter.WriteLine(StringTable.Get(5034), lambda, 1.0);
						streamWriter.WriteLine(StringTable.Get(5095));
						streamWriter.WriteLine("");
					}
					if (!numberFormat.IsReadOnly)
					{
						numberFormat.NumberDecimalDigits = 12;
					}
					streamWriter.WriteLine(StringTable.Get(5152));
					for (int i = 1; i <= bz.CntNodes; i++)
					{
						string coordinateLine = string.Format(StringTable.Get(5175), i, bz[i, 1], bz[i, 2], bz[i, 3]);
						streamWriter.WriteLine(coordinateLine);
					}
					streamWriter.WriteLine("");
					streamWriter.WriteLine(StringTable.Get(5210));
					for (int i = 1; i <= ca.CntElements; i++)
					{
						streamWriter.WriteLine(ca[i].F(i));
					}
					streamWriter.WriteLine("");
					// Parallel lists: fixedValues[k] belongs to fixedNodes[k].
					List<int> fixedNodes = new List<int>();
					List<double> fixedValues = new List<double>();
					streamWriter.WriteLine(StringTable.Get(5227));
					for (int i = 1; i <= cc.L; i++)
					{
						if (!(cc[i] is FO boundary))
						{
							continue;
						}
						int[] nodes = boundary.Nodes;
						foreach (int node in nodes)
						{
							// A node shared by several boundaries is listed once, with the first
							// boundary's value in cc order: dm for dirichlet_3D, dn for robin_3D.
							// Other types add nothing.
							if (fixedNodes.Contains(node))
							{
								continue;
							}
							switch (boundary.Type)
							{
							case eIFemBoundaryType.dirichlet_3D:
								streamWriter.WriteLine(string.Format(StringTable.Get(5244), node));
								fixedNodes.Add(node);
								fixedValues.Add(boundary.dm);
								break;
							case eIFemBoundaryType.robin_3D:
								streamWriter.WriteLine(string.Format(StringTable.Get(5244), node));
								fixedNodes.Add(node);
								fixedValues.Add(boundary.dn);
								break;
							}
						}
					}
					streamWriter.WriteLine("");
					streamWriter.WriteLine(StringTable.Get(5261));
					for (int i = 0; i < fixedNodes.Count; i++)
					{
						streamWriter.WriteLine(string.Format(StringTable.Get(5286), fixedNodes[i], fixedValues[i]));
					}
					streamWriter.WriteLine("");
					streamWriter.WriteLine(StringTable.Get(5307));
					streamWriter.WriteLine("");
					streamWriter.WriteLine(StringTable.Get(5314));
					streamWriter.WriteLine(StringTable.Get(5331));
					streamWriter.WriteLine(StringTable.Get(5342));
					streamWriter.WriteLine(StringTable.Get(5407));
					streamWriter.WriteLine(StringTable.Get(5307));
					streamWriter.WriteLine("");
					streamWriter.WriteLine(StringTable.Get(5478));
					streamWriter.WriteLine("");
					streamWriter.WriteLine(StringTable.Get(5501));
					streamWriter.Close();
				}
				return true;
			}
			catch (Exception ex)
			{
				excepion = ex;
				return false;
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = currentCulture;
			}
		}

		/// <summary>
		/// Allocates a DIC matrix and vectors sized to the node count and assembles elements and
		/// boundaries. bv, bw and bx are left in place for the caller.
		/// </summary>
		public bool CreateEquationSystem()
		{
			bv = null;
			bx = null;
			try
			{
				ClearGCMemory();
				excepion = null;
				int cnt = bz.CntNodes;
				bv = new StiffnessMatrixDIC();
				bv.Init(cnt, cnt);
				bx = new FemVector(cnt);
				bw = new FemVector(cnt);
				AssembleSystem(includeHBC: true);
				return true;
			}
			catch (Exception ex)
			{
				excepion = ex;
				return false;
			}
		}

		/// <summary>
		/// Allocates bv and bx, then calls only Set_Bc on each boundary entry. Element U calls are
		/// skipped and bw is left as it was.
		/// </summary>
		public bool CreateEquationSystemOnlyRobin()
		{
			bv = null;
			bx = null;
			try
			{
				ClearGCMemory();
				excepion = null;
				int cnt = bz.CntNodes;
				bv = new StiffnessMatrixDIC();
				bv.Init(cnt, cnt);
				bx = new FemVector(cnt);
				for (int i = 1; i <= cc.L; i++)
				{
					cc[i].Set_Bc(this);
				}
				return true;
			}
			catch (Exception ex)
			{
				excepion = ex;
				return false;
			}
		}

		/// <summary>
		/// eSolveTyp.cgp selects StiffnessMatrixSparse; any other value selects StiffnessMatrixDIC.
		/// After assembly, bw is zeroed and passed with bx to bv.L with 0.0001 and a cap of
		/// max(10000, 2 × nodes); e.g. 8000 nodes give 16000. A negative result returns false;
		/// otherwise boundaryFlowList is rebuilt.
		/// </summary>
		public bool Solve(eSolveTyp typ)
		{
			bv = null;
			bx = null;
			try
			{
				ClearGCMemory();
				excepion = null;
				this.L(StringTable.Get(3792));
				int cnt = bz.CntNodes;
				if (typ == eSolveTyp.cgp)
				{
					bv = new StiffnessMatrixSparse();
					bv.Init(cnt, cnt);
				}
				else
				{
					bv = new StiffnessMatrixDIC();
					bv.Init(cnt, cnt);
				}
				bw = new FemVector(cnt);
				bx = new FemVector(cnt);
				AssembleSystem(includeHBC: true);
				bw.fill_zero();
				int cgIterationsMax = Math.Max(10000, bz.CntNodes * 2);
				if (bv.L(bw, bx, 0.0001, cgIterationsMax) < 0)
				{
					return false;
				}
				this.L(StringTable.Get(3897));
				boundaryFlowList = CalcBoundaryFlowList();
				return true;
			}
			catch (FemExceptionCancelByUser ex)
			{
				excepion = ex;
				return false;
			}
			catch (Exception ex2)
			{
				excepion = ex2;
				return false;
			}
			finally
			{
				// bv and bx are dropped on every exit. CalcBoundaryFlowList has already run by
				// then, using the bw left by bv.L.
				bv = null;
				bx = null;
				ClearGCMemory();
			}
		}

		public void Writeln(string txt)
		{
			this.L(StringTable.Get(5510), txt);
		}

		public void Write(string txt)
		{
			this.L(StringTable.Get(5525), txt);
		}

		/// <summary>
		/// Sections are 1-based. The list is built on first use if Solve has not set it, and then
		/// kept. After a failed build it is empty, and any section throws.
		/// </summary>
		public BoundaryFlowEntry3D GetBoundaryFlowEntry3D(int section)
		{
			if (boundaryFlowList == null)
			{
				boundaryFlowList = CalcBoundaryFlowList();
			}
			return boundaryFlowList[section - 1];
		}

		public int CntBoundaryElements => cc.L;

		public int GetElementMaterialIndex(int iEle)
		{
			return ca[iEle].MatInd;
		}

		public FemMatrix[] GetElementFaces(int iEle)
		{
			return ca[iEle].L(this);
		}

		public double GetCoordinate(int iNode, int jColumn)
		{
			return bz[iNode, jColumn];
		}

		public IFemBoundaryElement GetBoundaryElement(int iB)
		{
			return cc[iB] as IFemBoundaryElement;
		}

		public double GetTemperature(int i)
		{
			return bw[i];
		}

		private static double SumFaceWeights(FemMatrix[] faces)
		{
			double sum = 0.0;
			foreach (FemMatrix face in faces)
			{
				sum += FemMatrix.L(face);
			}
			return sum;
		}

		/// <summary>
		/// Divides the sum of FemMatrix.gf over all faces by the sum of FemMatrix.L. Example: a
		/// summed vector (2, 4, 6) over a total of 4 gives (0.5, 1, 1.5). A total of 0 yields
		/// infinities or NaN.
		/// </summary>
		public static FemVector CalcCenter(FemMatrix[] faces)
		{
			FemVector result = new FemVector(0.0, 0.0, 0.0);
			double total = SumFaceWeights(faces);
			foreach (FemMatrix face in faces)
			{
				result.Addition(FemMatrix.gf(face));
			}
			result[1] /= total;
			result[2] /= total;
			result[3] /= total;
			return result;
		}

		public FemVector CalcCenter(int iEle)
		{
			return CalcCenter(GetElementFaces(iEle));
		}
	}
}
