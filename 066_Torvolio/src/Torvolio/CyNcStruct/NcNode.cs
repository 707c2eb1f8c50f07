using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.NcNodeTypes;
using Torvolio.CyNcStruct.Solids;
using Torvolio.PrilaZo;

namespace Torvolio.CyNcStruct
{
	/// <summary>
	/// A node of the NC structure tree: it holds parameters, movements, its own solids (Solids)
	/// and child nodes (Clients). Building the tree evaluates parameters and movements top down,
	/// builds each node's solids at their global placement, joins them into the node's body and
	/// combines every child's body with its parent's by the child's boolean operation.
	/// </summary>
	[Serializable]
	public class NcNode : NcBaseNode
	{
		/// <summary>
		/// In a turbo build: the node of the redundant tree whose body this node shares.
		/// </summary>
		internal NcNode m_hubParent;

		/// <summary>
		/// In a turbo build, on a hub node: the nodes that share its body.
		/// </summary>
		internal NcBaseObjCollection m_idsWatchingClients;

		/// <summary>
		/// Set once the node's body has been built in the current build.
		/// </summary>
		private bool mInit;

		/// <summary>
		/// A free node, not yet part of a tree (e.g. a machining node to be hung under a beam).
		/// </summary>
		public NcNode() : base((NcBaseNode)null)
		{
		}

		/// <summary>
		/// The root node of the tree.
		/// </summary>
		public NcNode(NcBaseTree tree) : base((NcBaseNode)null)
		{
			mParent = tree;
		}

		/// <summary>
		/// A node below parent; the caller adds it to parent.Clients.
		/// </summary>
		public NcNode(NcNode parent) : base(parent)
		{
		}

		protected NcNode(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		/// <summary>
		/// The node's own solids (NcBaseSolid objects).
		/// </summary>
		public NcBaseObjCollection Solids
		{
			get { return mSolids; }
		}

		public int SubItems
		{
			get { return mClients.Count; }
		}

		public NcNode SubItem(int index)
		{
			return GetClient(index);
		}

		/// <summary>
		/// The client nodes of this node (not deeper) whose type is typ.
		/// </summary>
		public NcBaseObjCollection FindNodes(int typ)
		{
			NcBaseObjCollection nodes = new NcBaseObjCollection();
			for (int i = 0; i < mClients.Count; i++)
			{
				NcNode node = GetClient(i);
				if (node != null && node.Typ == typ)
					nodes.Add(node);
			}
			return nodes;
		}

		public int ChildCount
		{
			get { return mClients.Count; }
		}

		public NcNode GetChild(int index)
		{
			return GetClient(index);
		}

		/// <summary>
		/// A null filter lets every node through.
		/// </summary>
		public bool IsFiltered(NcNodeFilterCollection filter)
		{
			return IsIn(filter);
		}

		/// <summary>
		/// The panel this node is part of: the nearest node up the tree (this one included) whose
		/// type is a panel axis type; null when there is none.
		/// </summary>
		public NcBaseNode FlagPanel
		{
			get
			{
				NcBaseNode node = this;
				while (node != null)
				{
					if (node.Typ >= NcNodeTypes.AxisTyp.Panel.eBegin && node.Typ <= NcNodeTypes.AxisTyp.Panel.eEnd)
					{
						return node;
					}
					node = node.ParentBaseObj as NcBaseNode;
				}
				return null;
			}
		}

		/// <summary>
		/// Hangs the machining node below this node with its origin at the given point of this
		/// node's frame and returns it.
		/// </summary>
		public NcNode CNC_PlaceMachineOperation(NcNode machine, Vector3 locPt)
		{
			if (machine == null)
			{
				return null;
			}
			machine.mParent = this;
			if (locPt != null)
			{
				machine.Movements.Add(new NcMovementTranslation(new Vector3(locPt)));
			}
			mClients.Add(machine);
			return machine;
		}

		/// <summary>
		/// Box of the node's body in the body's own frame (min, max) and the placement of that frame.
		/// With computeSolid set and no body yet, the body of the node's first solid is built for it
		/// (and dropped again). False when there is no body.
		/// </summary>
		public bool BeamGetLocalBox(bool computeSolid, ref Vector3 min, ref Vector3 max, ref Matrix34 matrix)
		{
			SolidObj body = mSolid;
			NcBaseSolid built = null;
			if (body == null && computeSolid)
			{
				NcBaseSolid first = GetSolid(0);
				if (first != null && first.ConstructSolidGeometry())
				{
					built = first;
					body = first.SolidObject;
				}
			}
			try
			{
				Vector3 boxMin;
				Vector3 boxMax;
				if (body == null || !body.GetLocalBox(out boxMin, out boxMax))
				{
					return false;
				}
				min = boxMin;
				max = boxMax;
				matrix = body.mMatrix;
				return true;
			}
			finally
			{
				if (built != null && built.SolidObject != null)
				{
					built.SolidObject.Dispose();
					built.SolidObject = null;
				}
			}
		}

		/// <summary>
		/// Deep copy of the node with its solids and sub nodes, hung below parentObj (the caller
		/// adds it to the parent's Clients).
		/// </summary>
		public override NcBaseObj Clone(object parentObj)
		{
			NcNode node;
			if (parentObj is NcNode)
			{
				node = new NcNode(parentObj as NcNode);
			}
			else if (parentObj is NcBaseTree)
			{
				node = new NcNode(parentObj as NcBaseTree);
			}
			else if (parentObj == null)
			{
				node = new NcNode();
			}
			else
			{
				throw new BaseNotSupportedException("wrong parentObj");
			}
			node.Copy(this);
			node.mMatrix = (mMatrix != null) ? new Matrix34(mMatrix) : null;
			foreach (NcBaseObj solid in mSolids)
			{
				node.mSolids.Add(solid.Clone(node));
			}
			foreach (NcBaseObj client in mClients)
			{
				node.mClients.Add(client.Clone(node));
			}
			return node;
		}

		/// <summary>
		/// Inserts a copy of the node (with its solids and sub nodes) below this node and returns it.
		/// </summary>
		public NcNode InsertBough(NcNode node)
		{
			if (node == null)
			{
				return null;
			}
			NcNode copy = node.Clone(this) as NcNode;
			mClients.Add(copy);
			return copy;
		}

		/// <summary>
		/// Evaluates the parameters and movements of this node, its solids and all sub nodes, top
		/// down (children read the values of their parents), and computes their matrices.
		/// </summary>
		public bool ComputeMovementsAndParameter()
		{
			try
			{
				if (!ComputeValues())
				{
					return false;
				}
				mMatrix = null;
				ComputeMatrix();
				foreach (NcBaseObj solid in mSolids)
				{
					if (!solid.ComputeValues())
					{
						return false;
					}
					solid.ComputeMatrix();
				}
				foreach (NcBaseObj client in mClients)
				{
					NcNode node = client as NcNode;
					if (node != null && !node.ComputeMovementsAndParameter())
					{
						return false;
					}
				}
				return true;
			}
			catch (Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return false;
			}
		}

		public bool ComputeMovementsAndParameters()
		{
			return ComputeMovementsAndParameter();
		}

		/// <summary>
		/// Drops the bodies of this node, its solids and all sub nodes, and marks them unbuilt.
		/// </summary>
		public void InitAllSolidObjects()
		{
			if (mSolid != null)
			{
				mSolid.Dispose();
				mSolid = null;
			}
			mInit = false;
			foreach (NcBaseObj obj in mSolids)
			{
				NcBaseSolid solid = obj as NcBaseSolid;
				if (solid != null && solid.SolidObject != null)
				{
					solid.SolidObject.Dispose();
					solid.SolidObject = null;
				}
			}
			foreach (NcBaseObj client in mClients)
			{
				NcNode node = client as NcNode;
				if (node != null)
				{
					node.InitAllSolidObjects();
				}
			}
		}

		/// <summary>
		/// Marks this node and all sub nodes unbuilt, keeping their bodies.
		/// </summary>
		internal void ResetInitFlag()
		{
			mInit = false;
			foreach (NcBaseObj client in mClients)
			{
				NcNode node = client as NcNode;
				if (node != null)
				{
					node.ResetInitFlag();
				}
			}
		}

		/// <summary>
		/// Builds the bodies of this branch. A node with a hub takes a copy of the hub's body moved
		/// to its own placement. The bodies of sub nodes with a difference, union or intersection
		/// are merged into this node's body (a node without solids takes such a body as its own);
		/// sub nodes with eAddNode (or nothing) keep their own.
		/// </summary>
		public bool ComputeSolidObjs()
		{
			try
			{
				if (mInit)
				{
					return true;
				}
				mInit = true;
				if (GenType() == eNcGenlevelResult.eAbort)
				{
					return true;
				}
				if (m_hubParent != null)
				{
					if (!m_hubParent.ComputeSolidObjs())
					{
						return false;
					}
					if (m_hubParent.SolidObject != null && m_hubParent.SolidObject.mCySolid != null)
					{
						Matrix34 global = ComputeGlobalMatrix();
						CySolid.Solid shared = m_hubParent.SolidObject.mCySolid.Transformed(new Matrix4(global));
						mSolid = new SolidObj(global, this, shared, null);
					}
					return true;
				}
				foreach (NcBaseObj obj in mSolids)
				{
					NcBaseSolid solid = obj as NcBaseSolid;
					if (solid != null)
					{
						if (solid.MaterialID < 0)
						{
							solid.MaterialID = MaterialID;
						}
						solid.ConstructSolidGeometry();
					}
				}
				AddNcNodes();
				bool result = true;
				foreach (NcBaseObj client in mClients)
				{
					NcNode node = client as NcNode;
					if (node == null)
					{
						continue;
					}
					if (!node.ComputeSolidObjs())
					{
						result = false;
						continue;
					}
					if (node.SolidObject == null || node.CrossReference != null)
					{
						continue;
					}
					switch (node.BooleanOperation)
					{
						case eBooleanOperation.eDifference:
						case eBooleanOperation.eUnion:
						case eBooleanOperation.eIntersection:
							// Without a body of its own this node takes the sub node's body.
							ApplyBooleanOperation(node);
							break;
					}
				}
				return result;
			}
			catch (Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return false;
			}
		}

		/// <summary>
		/// True when the other node describes the same body within the tolerance: same type,
		/// parameters, attributes, solids and sub nodes (movements only when withMovements is set).
		/// </summary>
		internal bool UnifiedCleanupCompare(NcNode other, double tolerance, bool withMovements)
		{
			if (other == null || other.Typ != Typ || other.mSolids.Count != mSolids.Count || other.mClients.Count != mClients.Count)
			{
				return false;
			}
			if (!CheckEqual(other) || !CheckEqual(other, tolerance))
			{
				return false;
			}
			if (withMovements && !CheckEqualMovements(other, tolerance))
			{
				return false;
			}
			for (int i = 0; i < mSolids.Count; i++)
			{
				NcBaseObj a = mSolids[i] as NcBaseObj;
				NcBaseObj b = other.mSolids[i] as NcBaseObj;
				if (a == null || b == null || a.GetType() != b.GetType() || !a.CheckEqual(b, tolerance) || !a.CheckEqualMovements(b, tolerance))
				{
					return false;
				}
			}
			for (int i = 0; i < mClients.Count; i++)
			{
				NcNode a = mClients[i] as NcNode;
				NcNode b = other.mClients[i] as NcNode;
				if (a == null || b == null || !a.UnifiedCleanupCompare(b, tolerance, true))
				{
					return false;
				}
			}
			return true;
		}

		#region beam nodes

		// A beam node holds its placement as movements (origin at the start of the axis, x along
		// the axis), the parameters LX (length), WY (width), HZ (height), ExB and ExE (extension
		// before the start and after the end, set by CNC_AddCut) and one solid, the beam body,
		// whose movements put the cross-section against the axis by the posture. Machining nodes
		// hang below it as sub nodes with a boolean operation.

		/// <summary>
		/// A beam of rectangular cross-section placed by matrix (origin at the axis start, x along
		/// the axis), the section set against the axis by posture and turned by rotX (radians)
		/// about the axis. With addToTree the node is added to this node's sub nodes.
		/// </summary>
		public NcNode CreateBeamNode(bool addToTree, string name, Matrix34 matrix, eAxisPosture posture, double length, double width, double height, double rotX, int materialID)
		{
			try
			{
				NcNode beam = NewBeamNode(addToTree, name, matrix, length, width, height, materialID, AxisTyp.eCOMMON);
				int fy;
				int fz;
				GetPostureFactors(posture, out fy, out fz);
				SolidBrick body = new SolidBrick(beam, "BEAM", "&LX+&ExB+&ExE", "&WY", "&HZ");
				body.MaterialID = materialID;
				body.Movements.AddTranslation("0", (fy == 0) ? "0" : ((fy < 0) ? "-0.5*&WY" : "0.5*&WY"),
					(fz == 0) ? "0" : ((fz < 0) ? "-0.5*&HZ" : "0.5*&HZ"));
				if (Math.Abs(rotX) > 1e-10)
				{
					body.Movements.Add(new NcMovementRotation(new Vector3(rotX, 0, 0)));
				}
				body.Movements.AddTranslation("0.5*&LX+0.5*&ExE-0.5*&ExB", "0", "0");
				beam.Solids.Add(body);
				beam.ComputeMovementsAndParameter();
				return beam;
			}
			catch (Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return null;
			}
		}

		public NcNode CreateBeamNode(bool addToTree, string name, Matrix34 matrix, eAxisPosture posture, double length, double width, double height, int materialID)
		{
			return CreateBeamNode(addToTree, name, matrix, posture, length, width, height, 0.0, materialID);
		}

		/// <summary>
		/// A beam from p1 to p2 (see the matrix form).
		/// </summary>
		public NcNode CreateBeamNode(bool addToTree, string name, Vector3 p1, Vector3 p2, eAxisPosture posture, double width, double height, double rotX, int materialID)
		{
			return CreateBeamNode(addToTree, name, Matrix34.FromTwoPoints(p1, p2), posture, p1.GetDistanceTo(p2), width, height, rotX, materialID);
		}

		public NcNode CreateBeamNode(bool addToTree, string name, Vector3 p1, Vector3 p2, eAxisPosture posture, double width, double height, int materialID)
		{
			return CreateBeamNode(addToTree, name, p1, p2, posture, width, height, 0.0, materialID);
		}

		/// <summary>
		/// A beam along the axis ray, from its origin to its end (see the matrix form).
		/// </summary>
		public NcNode CreateBeamNode(bool addToTree, string name, RayXYZ axis, eAxisPosture posture, double width, double height, double rotX, int materialID)
		{
			return CreateBeamNode(addToTree, name, axis.Org, axis.End, posture, width, height, rotX, materialID);
		}

		public NcNode CreateBeamNode(bool addToTree, string name, RayXYZ axis, eAxisPosture posture, double width, double height, int materialID)
		{
			return CreateBeamNode(addToTree, name, axis.Org, axis.End, posture, width, height, 0.0, materialID);
		}

		/// <summary>
		/// A beam of the cross-section polygon (y, z) swept along the axis points (same frame as
		/// matrix: this node's frame), placed by matrix with the given length.
		/// </summary>
		public NcNode CreateBeamNode(bool addToTree, string name, Matrix34 matrix, double length, Vector3List axisPoints, Poly2 crossSection, int materialID = 1)
		{
			try
			{
				if (axisPoints == null || axisPoints.Count < 2 || crossSection == null || crossSection.Points.Count < 3)
				{
					return null;
				}
				double minY = double.MaxValue, maxY = double.MinValue, minZ = double.MaxValue, maxZ = double.MinValue;
				foreach (Vector2 p in crossSection.Points)
				{
					minY = Math.Min(minY, p.x);
					maxY = Math.Max(maxY, p.x);
					minZ = Math.Min(minZ, p.y);
					maxZ = Math.Max(maxZ, p.y);
				}
				NcNode beam = NewBeamNode(addToTree, name, matrix, length, maxY - minY, maxZ - minZ, materialID, AxisTyp.eSPLINE);
				// Offsets of the section box centre from the axis, which NcPage reads for spline axes.
				beam.Parameter.Add(new NcPara("DeviY", 0.5 * (minY + maxY)));
				beam.Parameter.Add(new NcPara("DeviZ", 0.5 * (minZ + maxZ)));
				// The path is held centred on the body origin, which sits at half the length.
				Matrix34 toLocal = matrix.Inverse() * Matrix34.Translation(-0.5 * length, 0, 0);
				Vector3List spline = new Vector3List();
				foreach (Vector3 p in axisPoints)
				{
					spline.Add(toLocal.MultPoint(p));
				}
				SolidPolyAlongSpline body = new SolidPolyAlongSpline(beam, "BEAM", "&LX", "&ExB", "&ExE", new NcParaCollection(), new NcParaCollection(), spline);
				body.SetCrossPolyKoords(crossSection);
				body.MaterialID = materialID;
				body.Movements.AddTranslation("0.5*&LX", "0", "0");
				beam.Solids.Add(body);
				beam.ComputeMovementsAndParameter();
				return beam;
			}
			catch (Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// A beam of rectangular section (set against the points by posture) swept along the axis
		/// points; see the polygon form.
		/// </summary>
		public NcNode CreateBeamNode(bool addToTree, string name, Matrix34 matrix, double length, Vector3List axisPoints, eAxisPosture posture, double width, double height, int materialID)
		{
			int fy;
			int fz;
			GetPostureFactors(posture, out fy, out fz);
			double cy = fy * 0.5 * width;
			double cz = fz * 0.5 * height;
			Poly2 section = new Poly2();
			// Wound clockwise in (y, z), which the sweep turns into an outward-facing body.
			section.Points.Add(new Vector2(cy - 0.5 * width, cz - 0.5 * height));
			section.Points.Add(new Vector2(cy - 0.5 * width, cz + 0.5 * height));
			section.Points.Add(new Vector2(cy + 0.5 * width, cz + 0.5 * height));
			section.Points.Add(new Vector2(cy + 0.5 * width, cz - 0.5 * height));
			return CreateBeamNode(addToTree, name, matrix, length, axisPoints, section, materialID);
		}

		/// <summary>
		/// A swept beam along the points (this node's frame); guide is the plan direction of the
		/// run: the beam frame stands on it, level, at the height of the plane z = 0.
		/// </summary>
		public NcNode CreateBeamNode(bool addToTree, string name, RayXYZ guide, Vector3List axisPoints, Poly2 crossSection, int materialID)
		{
			Vector3 start = new Vector3(guide.Org.x, guide.Org.y, 0.0);
			Vector3 end = new Vector3(guide.Org.x + guide.Dir.x, guide.Org.y + guide.Dir.y, 0.0);
			return CreateBeamNode(addToTree, name, Matrix34.FromTwoPoints(start, end), start.GetDistanceTo(end), axisPoints, crossSection, materialID);
		}

		/// <summary>
		/// A swept beam from the first to the last of the points (this node's frame).
		/// </summary>
		public NcNode CreateBeamNode(bool addToTree, string name, Vector3List axisPoints, Poly2 crossSection, int materialID)
		{
			if (axisPoints == null || axisPoints.Count < 2)
			{
				return null;
			}
			Vector3 start = axisPoints[0];
			Vector3 end = axisPoints[axisPoints.Count - 1];
			return CreateBeamNode(addToTree, name, Matrix34.FromTwoPoints(start, end), start.GetDistanceTo(end), axisPoints, crossSection, materialID);
		}

		/// <summary>
		/// A node without solids that only groups sub nodes (and may carry a placement).
		/// </summary>
		public NcNode CreateLogicalNode(string name)
		{
			NcNode node = new NcNode(this);
			node.Name = name;
			node.mLogical = true;
			mClients.Add(node);
			return node;
		}

		/// <summary>
		/// Places the node by matrix (this node's parent frame) in place of its movements. With
		/// fnRecursive the parameters and matrices of the whole branch are computed again,
		/// otherwise only this node's matrix.
		/// </summary>
		public void TransformCoordinates(bool fnRecursive, Matrix34 matrix)
		{
			mMovements.Clear();
			AddPlacement(mMovements, matrix);
			if (fnRecursive)
			{
				ComputeMovementsAndParameter();
			}
			else
			{
				mMatrix = null;
				ComputeMatrix();
			}
		}

		/// <summary>
		/// A copy of the template node placed below this node at the global placement matrix
		/// (after the template's own movements). With addToTree it is added to the sub nodes.
		/// </summary>
		public NcNode PlaceTemplateNode(bool addToTree, NcNode template, Matrix34 matrix)
		{
			if (template == null)
			{
				return null;
			}
			NcNode copy = template.Clone(this) as NcNode;
			Matrix34 global = ComputeGlobalMatrix();
			AddPlacement(copy.Movements, (global != null) ? matrix * global.Inverse() : matrix);
			if (addToTree)
			{
				mClients.Add(copy);
			}
			copy.ComputeMovementsAndParameter();
			return copy;
		}

		/// <summary>
		/// A copy of the template laid along the ray (global): its length LX is the ray length,
		/// turned by rotX (radians) about the ray.
		/// </summary>
		public NcNode PlaceTemplateNode(bool addToTree, NcNode template, RayXYZ ray, double rotX)
		{
			if (template == null || ray == null)
			{
				return null;
			}
			NcNode copy = PlaceTemplateNode(addToTree, template, Matrix34.RotationX(rotX) * Matrix34.FromTwoPoints(ray.Org, ray.End));
			NcPara lx = copy.Parameter.Find("LX");
			if (lx != null)
			{
				lx.mVal.dVal = ray.Dir.Length;
				lx.mVal.cVal = null;
				copy.ComputeMovementsAndParameter();
			}
			return copy;
		}

		/// <summary>
		/// True when the point (global) lies nearer the start of the beam than its end.
		/// </summary>
		public bool BeamIsPointOnBegin(Vector3 point)
		{
			Vector3 local = ComputeGlobalMatrix().Inverse().MultPoint(point);
			return local.x < 0.5 * GetParaDouble(0);
		}

		/// <summary>
		/// Shortens or lengthens the beam at the end nearer the point (global) to where its axis
		/// meets the plane, moved by distance along the plane normal. False when the axis runs
		/// parallel to the plane or the beam would vanish.
		/// </summary>
		public bool BeamTrimOnPlane(Vector3 point, PlanePN plane, double distance)
		{
			Matrix34 global = ComputeGlobalMatrix();
			PlanePN local = plane * global.Inverse();
			Vector3 n = Vector3.Normalize(local.Normal);
			if (Math.Abs(n.x) < 1e-06)
			{
				return false;
			}
			Vector3 p = local.Point + n * distance;
			double length = GetParaDouble(0);
			// Where the plane crosses the axis line (y = z = 0).
			double x = p.x + (n.y * p.y + n.z * p.z) / n.x;
			if (BeamIsPointOnBegin(point))
			{
				if (x >= length - 1e-06)
				{
					return false;
				}
				mMovements.Insert(new NcMovementTranslation(new Vector3(x, 0, 0)), 0);
				SetParaDouble("LX", length - x);
				// Sub nodes keep their place on the beam.
				foreach (NcBaseObj client in mClients)
				{
					client.Movements.Add(new NcMovementTranslation(new Vector3(-x, 0, 0)));
				}
			}
			else
			{
				if (x <= 1e-06)
				{
					return false;
				}
				SetParaDouble("LX", x);
			}
			return ComputeMovementsAndParameter();
		}

		/// <summary>
		/// Takes back the end allowances given by CNC_AddCut.
		/// </summary>
		public void CNC_InitBeamEnds()
		{
			NcPara para = mParameter.Find("ExB");
			if (para != null)
			{
				para.mVal.dVal = 0.0;
			}
			para = mParameter.Find("ExE");
			if (para != null)
			{
				para.mVal.dVal = 0.0;
			}
			ComputeMovementsAndParameter();
		}

		/// <summary>
		/// True for a machining node (a CNC machine type).
		/// </summary>
		public bool CNC_IsCutNode()
		{
			return mTyp > CNCMachineTyp.eBEGIN && mTyp < CNCMachineTyp.eEND;
		}

		/// <summary>
		/// True for a machining node that works the given end of its beam: its parameter RL is rl
		/// (1 the start, 0 the end, as the saws set it).
		/// </summary>
		public bool CNC_IsCutNode(int rl)
		{
			return CNC_IsCutNode() && mParameter.Find("RL") != null && (int)mParameter.FindDouble("RL") == rl;
		}

		/// <summary>
		/// Gives the beam an allowance at its start (rl 1) or end (rl 0), as long as width and
		/// height together, so that a saw placed there shapes the whole end even where its plane
		/// lies beyond the beam.
		/// </summary>
		public void CNC_AddCut(int rl)
		{
			double allowance = mParameter.FindDouble("WY") + mParameter.FindDouble("HZ");
			string name = (rl != 0) ? "ExB" : "ExE";
			NcPara para = mParameter.Find(name);
			if (para == null)
			{
				para = new NcPara(name, 0.0);
				mParameter.Add(para);
			}
			para.mVal.dVal = Math.Max(para.mVal.dVal, allowance);
			ComputeMovementsAndParameter();
		}

		/// <summary>
		/// The saw parameters (beam frame) for cutting the beam on cut1 (moved by distance along
		/// its normal): the end of the beam nearer refPoint (global) is cut off. With cut2 too, a
		/// V-cut between both planes (typ concave takes the planes the other way round).
		/// </summary>
		public CncBasePara CNC_RequestSaw(Vector3 refPoint, PlanePN cut1, PlanePN cut2, double distance, CncSaws.eVCutTyp typ)
		{
			if (cut1 == null)
			{
				return null;
			}
			Matrix34 toLocal = ComputeGlobalMatrix().Inverse();
			Vector3 refLocal = toLocal.MultPoint(refPoint);
			double length = GetParaDouble(0);
			double width = mParameter.FindDouble("WY");
			double height = mParameter.FindDouble("HZ");
			Vector3 centre = GetSectionCentre();
			int rl = (refLocal.x < 0.5 * length) ? 1 : 0;
			PlanePN plane1 = PlaneTowardsEnd(cut1 * toLocal, rl);
			plane1.InParallelDisplace(distance);
			if (cut2 == null)
			{
				Vector3 n = plane1.Normal;
				// The point where the plane crosses the section centre line (or, for a plane along
				// the beam, the one below the reference point).
				Vector3 b = new Vector3(refLocal.x, centre.y, centre.z);
				if (Math.Abs(n.x) > 1e-06)
				{
					b.x = plane1.Point.x + (n.y * (plane1.Point.y - centre.y) + n.z * (plane1.Point.z - centre.z)) / n.x;
				}
				Vector3 q = b - n * Vector3.DotProduct(n, b - plane1.Point);
				// The saw body is built for the unmirrored side and mirrored in x for rl 1.
				Vector3 m = (rl != 0) ? new Vector3(-n.x, n.y, n.z) : n;
				CncSaws.ParaSawCut saw = new CncSaws.ParaSawCut();
				saw.RL = rl;
				saw.Length = q.x;
				saw.crossY = q.y + 0.5 * width;
				saw.crossZ = 0.5 * height - q.z;
				saw.bevel = Math.Acos(Math.Max(-1.0, Math.Min(1.0, -m.y))) * 180.0 / Math.PI;
				saw.angle = Math.Atan2(m.x, m.z) * 180.0 / Math.PI;
				return saw;
			}
			PlanePN plane2 = PlaneTowardsEnd(cut2 * toLocal, rl);
			plane2.InParallelDisplace(distance);
			Vector3 dir = Vector3.CrossProduct(plane1.Normal, plane2.Normal);
			if (dir.Length < 1e-06)
			{
				return new CncBasePara("CNC_RequestSaw: the cut planes are parallel");
			}
			// The V axis point: both planes meet on the line through it.
			RayXYZ axis = RayXYZ.GetInterRay(plane1, plane2);
			if (axis == null)
			{
				return new CncBasePara("CNC_RequestSaw: the cut planes do not meet");
			}
			Vector3 org = axis.Org;
			// The cut body is built for the start end and mirrored in x for the end (rl 0).
			Vector3 n1 = (rl == 0) ? new Vector3(-plane1.Normal.x, plane1.Normal.y, plane1.Normal.z) : plane1.Normal;
			Vector3 n2 = (rl == 0) ? new Vector3(-plane2.Normal.x, plane2.Normal.y, plane2.Normal.z) : plane2.Normal;
			bool firstLeft = (n1.y >= n2.y) != (typ == CncSaws.eVCutTyp.concave);
			Vector3 left = firstLeft ? n1 : n2;
			Vector3 right = firstLeft ? n2 : n1;
			CncSaws.ParaVCut vcut = new CncSaws.ParaVCut();
			vcut.RL = rl;
			vcut.refPage = eRefPageTyp.eBottom;
			// The V body stands at the top right edge of the section above the bottom page.
			vcut.Length = org.x;
			vcut.crossY = org.y - centre.y + 0.5 * width;
			vcut.crossZ = org.z - centre.z - 0.5 * height;
			// New_V_Cut hands anR and piR to the left plane of the V body, anL and piL to its right.
			vcut.piR = Math.Acos(Math.Max(-1.0, Math.Min(1.0, left.y))) * 180.0 / Math.PI;
			vcut.anR = Math.Atan2(left.x, left.z) * 180.0 / Math.PI;
			vcut.piL = Math.Acos(Math.Max(-1.0, Math.Min(1.0, -right.y))) * 180.0 / Math.PI;
			vcut.anL = Math.Atan2(right.x, right.z) * 180.0 / Math.PI;
			return vcut;
		}

		/// <summary>
		/// The parameters of a valley or hip ridge cut of the beam's top by the two roof planes (or
		/// one): the cut runs along the beam through where the planes meet above refPoint. Valley
		/// rafters and boards and valley metal get a groove, other beams a ridge.
		/// </summary>
		public CncBasePara CNC_RequestSawValleyHipRidge(Vector3 refPoint, PlanePN target1, PlanePN target2)
		{
			if (target1 == null)
			{
				return null;
			}
			Matrix34 toLocal = ComputeGlobalMatrix().Inverse();
			Vector3 refLocal = toLocal.MultPoint(refPoint);
			double width = mParameter.FindDouble("WY");
			double height = mParameter.FindDouble("HZ");
			Vector3 centre = GetSectionCentre();
			PlanePN p1 = target1 * toLocal;
			PlanePN p2 = (target2 != null) ? target2 * toLocal : p1;
			// Slopes across the beam (dz/dy) of both planes.
			double s1 = -p1.Normal.y / p1.Normal.z;
			double s2 = -p2.Normal.y / p2.Normal.z;
			if (double.IsNaN(s1) || double.IsInfinity(s1) || double.IsNaN(s2) || double.IsInfinity(s2))
			{
				return new CncBasePara("CNC_RequestSawValleyHipRidge: a plane stands upright to the beam");
			}
			// The ridge (or groove) line above the reference point, where the planes meet.
			double y = centre.y;
			if (Math.Abs(s1 - s2) > 1e-08)
			{
				double z1 = PlaneHeight(p1, refLocal.x, 0.0);
				double z2 = PlaneHeight(p2, refLocal.x, 0.0);
				y = (z2 - z1) / (s1 - s2);
			}
			double z = PlaneHeight(p1, refLocal.x, y);
			bool valley = mTyp == AxisTyp.Timber.eVALLEYRAFTER || mTyp == AxisTyp.Timber.eVALLEYBOARD
				|| mTyp == AxisTyp.Timber.eCURVEDVALLEYBOARD || mTyp == AxisTyp.RoofDetails.eVALLEY_METAL;
			CncSaws.ParaValleyRidgeCut cut = new CncSaws.ParaValleyRidgeCut();
			cut.typ = valley ? CncSaws.eValleyRidgeCutTyp.valley : CncSaws.eValleyRidgeCutTyp.hipRidge;
			cut.refPage = eRefPageTyp.eTop;
			cut.range = 0;
			cut.Length = refLocal.x;
			cut.crossY = centre.y + 0.5 * width - y;
			cut.height = z - (centre.z - 0.5 * height);
			// On the top page the left pitch (angle2) faces the beam's right side (-y).
			double sRight = valley ? Math.Min(s1, s2) : Math.Max(s1, s2);
			double sLeft = valley ? Math.Max(s1, s2) : Math.Min(s1, s2);
			cut.angle2 = Math.Atan(sRight) * 180.0 / Math.PI;
			cut.angle1 = -Math.Atan(sLeft) * 180.0 / Math.PI;
			if (valley)
			{
				cut.angle2 = -cut.angle2;
				cut.angle1 = -cut.angle1;
			}
			return cut;
		}

		/// <summary>
		/// The new beam node: name, material, type, the parameters LX, WY, HZ, ExB, ExE (in this
		/// order, read by index elsewhere) and the placement.
		/// </summary>
		private NcNode NewBeamNode(bool addToTree, string name, Matrix34 matrix, double length, double width, double height, int materialID, int typ)
		{
			NcNode beam = new NcNode(this);
			beam.Name = name;
			beam.MaterialID = materialID;
			beam.Typ = typ;
			beam.Parameter.Add(new NcPara("LX", length));
			beam.Parameter.Add(new NcPara("WY", width));
			beam.Parameter.Add(new NcPara("HZ", height));
			beam.Parameter.Add(new NcPara("ExB", 0.0));
			beam.Parameter.Add(new NcPara("ExE", 0.0));
			AddPlacement(beam.Movements, matrix);
			if (addToTree)
			{
				mClients.Add(beam);
			}
			return beam;
		}

		/// <summary>
		/// Side of the section centre from the axis for a posture (-1, 0, 1 half widths in y and
		/// half heights in z): the posture names the point of the section (left is +y, top is +z)
		/// that lies on the axis.
		/// </summary>
		private static void GetPostureFactors(eAxisPosture posture, out int fy, out int fz)
		{
			fy = 0;
			fz = 0;
			switch (posture)
			{
				case eAxisPosture.eTopLeft: fy = -1; fz = -1; break;
				// VERTICAL_SIDE (eZHorizEdge): the roof structure raises that rafter's axis so "the top of the cross-section reaches the roof plane".
				// Horizontale: the bar tools draw the bar below its axis and raise the axis by the height for a bar placed at its bottom.
				case eAxisPosture.eTopMiddle: case eAxisPosture.eZHorizEdge: case eAxisPosture.Horizontale: fz = -1; break;
				case eAxisPosture.eTopRight: fy = 1; fz = -1; break;
				case eAxisPosture.eBottomLeft: fy = -1; fz = 1; break;
				// Center: the roof preview's wall beam (CreateDiffHelpSolids) gets its height from its axis up to above the roof.
				case eAxisPosture.eBottomMiddle: case eAxisPosture.Center: fz = 1; break;
				case eAxisPosture.eBottomRight: fy = 1; fz = 1; break;
				case eAxisPosture.eLeftMiddle: fy = -1; break;
				case eAxisPosture.eRightMiddle: fy = 1; break;
			}
		}

		/// <summary>
		/// The centre of the beam's section in the beam frame (y, z of the body's placement).
		/// </summary>
		private Vector3 GetSectionCentre()
		{
			NcBaseSolid body = GetSolid(0);
			if (body == null || body.Matrix == null)
			{
				return new Vector3();
			}
			return new Vector3(0, body.Matrix.Origin.y, body.Matrix.Origin.z);
		}

		/// <summary>
		/// The plane (beam frame) with its unit normal turned towards the beam end that is cut
		/// off: the start for rl 1, the end for rl 0.
		/// </summary>
		private static PlanePN PlaneTowardsEnd(PlanePN plane, int rl)
		{
			Vector3 n = Vector3.Normalize(plane.Normal);
			if ((rl != 0 && n.x > 0) || (rl == 0 && n.x < 0))
			{
				n = n * -1.0;
			}
			return new PlanePN(plane.Point, n);
		}

		/// <summary>
		/// Height z of the plane at (x, y).
		/// </summary>
		private static double PlaneHeight(PlanePN plane, double x, double y)
		{
			Vector3 n = plane.Normal;
			Vector3 p = plane.Point;
			return p.z - (n.x * (x - p.x) + n.y * (y - p.y)) / n.z;
		}

		/// <summary>
		/// Adds movements that give the rigid placement matrix: rotations about x, y and z (applied
		/// in that order) and then the translation.
		/// </summary>
		private static void AddPlacement(NcMovementCollection movements, Matrix34 matrix)
		{
			if (matrix == null)
			{
				return;
			}
			double rx;
			double ry;
			double rz;
			double sy = matrix[0, 2];
			if (Math.Abs(sy) < 1.0 - 1e-12)
			{
				ry = Math.Asin(sy);
				rx = Math.Atan2(-matrix[1, 2], matrix[2, 2]);
				rz = Math.Atan2(-matrix[0, 1], matrix[0, 0]);
			}
			else
			{
				ry = (sy > 0) ? 0.5 * Math.PI : -0.5 * Math.PI;
				rx = Math.Atan2(matrix[2, 1], matrix[1, 1]);
				rz = 0.0;
			}
			if (Math.Abs(rx) > 1e-12 || Math.Abs(ry) > 1e-12 || Math.Abs(rz) > 1e-12)
			{
				movements.Add(new NcMovementRotation(new Vector3(rx, ry, rz)));
			}
			movements.Add(new NcMovementTranslation(new Vector3(matrix.Origin)));
		}

		#endregion

		/// <summary>
		/// A hub holds its body untransformed: its own matrix is dropped.
		/// </summary>
		internal void ResetMovementsForTurbos()
		{
			mMatrix = null;
			mCntMirrows = 0;
		}
	}
}
