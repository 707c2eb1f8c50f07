using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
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
