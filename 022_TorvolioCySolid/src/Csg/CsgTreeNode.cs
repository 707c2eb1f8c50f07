using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// Abstract node in a Constructive Solid Geometry tree.
	/// </summary>
	[Serializable]
	public abstract class CsgTreeNode : ICloneable, ISerializable
	{
		#region Fields
		private int _commonVersion = _currentVersion;
		protected string name = string.Empty;
		/// <summary>
		/// Readonly, so the matrix object is never replaced; changes happen in place, as
		/// CopyValuesTo does.
		/// </summary>
		protected readonly Matrix4 transformation = new Matrix4();
		protected CsgTreeNode parent = null;
		/// <summary>
		/// Null marks a leaf; inner nodes always have a list, even when empty.
		/// </summary>
		protected readonly BaseList<CsgTreeNode> leaves = null;
		protected CsgSolidInfo solidInfo = null;

		/// <summary>
		/// Current version of the CsgTreeNode class.
		/// </summary>
		private const int _currentVersion = 1;
		#endregion

		/// <summary>
		/// See IClonable interface description.
		/// </summary>
		/// <returns>Cloned object.</returns>
		public abstract object Clone();

		/// <summary>
		/// Computes the node's solid.
		/// </summary>
		/// <returns>Node's solid.</returns>
		public abstract Solid ComputeSolid(Transform3DList texTransformList);

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="parentNode">Parent node.</param>
		/// <param name="leafFlag">Indicates whether node object will be a leaf.</param>
		protected CsgTreeNode(CsgTreeNode parentNode, bool leafFlag)
		{
			parent = parentNode;
			// Operation nodes start with room for two operands.
			leaves = leafFlag ? null : new BaseList<CsgTreeNode>(2);
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Source node.</param>
		/// <exception cref="BaseArgumentNullException">source is a null reference.</exception>
		protected CsgTreeNode(CsgTreeNode source)
		{
			if(source == null) // source == null?
				throw new BaseArgumentNullException("source");
			else
			{
				_commonVersion = source._commonVersion;
				name = source.Name;
				transformation = new Matrix4(source.transformation);
				// Copies the source's parent reference; callers fix it with SetParent.
				parent = source.parent;
				if(source.leaves != null)
				{
					// deep copy of leaf nodes
					leaves = new BaseList<CsgTreeNode>(source.leaves.Count);
					foreach(CsgTreeNode leaf in source.leaves)
					{
						// Each child is cloned, so copies never share subtrees.
						leaves.Add(leaf.Clone() as CsgTreeNode);
					}
				}
				else
					leaves = null;
			}
		}

		/// <exclude/>
		protected CsgTreeNode(SerializationInfo info, StreamingContext context)
		{
			_commonVersion = info.GetInt32("version");
			name = info.GetString("name");
			transformation = (Matrix4)info.GetValue("transformation", typeof(Matrix4));
			// Parent is not serialized and stays null until SetParent runs after loading.
			leaves = (BaseList<CsgTreeNode>)info.GetValue("leaves", typeof(BaseList<CsgTreeNode>));
		}		

		/// <summary>
		/// Provides all the information needed to serialize a CsgTreeNode object.
		/// </summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Serialization context.</param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Saving always writes the current version.
			_commonVersion = _currentVersion;
			info.AddValue("version", _commonVersion);
			info.AddValue("name", name);
			info.AddValue("transformation", transformation);
			info.AddValue("leaves", leaves);
		}

		/// <summary>
		/// Name of the tree node.
		/// </summary>
		public string Name
		{
			get
			{
				return name;
			} 
			set
			{
				name = value;
			}
		}

		/// <summary>
		/// The node's local transformation.
		/// </summary>
		public Matrix4 Transformation
		{
			get
			{
				return transformation;
			}
		}

		/// <summary>
		/// Indicates whether node is a root.
		/// </summary>
		public bool IsRoot
		{
			get
			{
				return parent == null;
			}
		}

		/// <summary>
		/// Indicates whether node is a leaf.
		/// </summary>
		public bool IsLeaf
		{
			get
			{
				return (leaves == null);
			}
		}

		/// <summary>
		/// Leaves of node or null if node is a leaf.
		/// </summary>
		public BaseList<CsgTreeNode> Leaves
		{
			get
			{
				return leaves;
			}
		}

		/// <summary>
		/// Associated solid information.
		/// </summary>
		public CsgSolidInfo SolidInfo
		{
			get
			{
				return solidInfo;
			}
		}

		/// <summary>
		/// Sets the node's parent and fix parent pointers of childs.
		/// </summary>
		/// <param name="parentNode">Parent node.</param>
		internal void SetParent(CsgTreeNode parentNode)
		{
			parent = parentNode;
			if(leaves != null)
			{
				foreach(CsgTreeNode leaf in leaves)
				{
					// Recursive, so one call on the root relinks the whole subtree.
					leaf.SetParent(this);
				}
			}
		}

		/// <summary>
		/// Separates node subtree from parent and returns it as a tree.
		/// </summary>
		/// <returns>Node subtree.</returns>
		internal CsgTreeNode GetRoot()
		{
			// The clone keeps the clone's children linked to their old parents; only the top
			// parent is cleared.
			CsgTreeNode newRoot = Clone() as CsgTreeNode;
			newRoot.parent = null;
			return newRoot;
		}

		/// <summary>
		/// Collects all material indices used by subordinated nodes.
		/// </summary>
		/// <returns>List of used material indices.</returns>
		public List<int> CollectUsedMaterialIndices()
		{
			List<int> indices = new List<int>();
			CollectUsedMaterialIndices(this, indices);
			return indices;
		}

		/// <summary>
		/// Adjust all material indices used by node and all of the subordinated nodes with offset.
		/// </summary>
		/// <param name="offset">Offset.</param>
		public void FixMaterialIndices(int offset)
		{
			// Each solid node adjusts its own indices once, then the call goes on down through all
			// children.
			if(this as CsgNodeSolid != null)
				((CsgNodeSolid)this).FixMaterialIndices(offset);
			if(leaves != null)
			{
				foreach(CsgTreeNode leaf in leaves)
				{
					leaf.FixMaterialIndices(offset);
				}
			}
		}

		/// <summary>
		/// Adjust all material indices used by node and all of the subordinated nodes via a map.
		/// </summary>
		/// <param name="oldIndices">Old indices.</param>
		/// <param name="newIndices">New indices.</param>
		public void FixMaterialIndices(List<int> oldIndices, List<int> newIndices)
		{
			if(this as CsgNodeSolid != null)
				((CsgNodeSolid)this).FixMaterialIndices(oldIndices, newIndices);
			if(leaves != null)
			{
				foreach(CsgTreeNode leaf in leaves)
				{
					leaf.FixMaterialIndices(oldIndices, newIndices);
				}
			}
		}

		/// <summary>
		/// Updates all material indices accoding to a removed one, for node and all of the subordinated nodes.
		/// </summary>
		/// <param name="removedIndex">Removed index.</param>
		/// <param name="materialCount">Material count.</param>
		public void FixMaterialIndices(int removedIndex, int materialCount)
		{
			if(this as CsgNodeSolid != null)
				((CsgNodeSolid)this).FixMaterialIndices(removedIndex, materialCount);
			if(leaves != null)
			{
				foreach(CsgTreeNode leaf in leaves)
				{
					leaf.FixMaterialIndices(removedIndex, materialCount);
				}
			}
		}

		/// <summary>
		/// Checks wether a given destination node has the same structure as the current one.
		/// </summary>
		/// <param name="destNode">Destination node.</param>
		/// <returns>True or false.</returns> 
		public bool HasEqualStructure(CsgTreeNode destNode)
		{
			// compare types
			if(GetType() != destNode.GetType())
				return false;

			// compare subordinated leafs
			if(leaves == null) // we are a leaf?
			{
				return (destNode.leaves == null);
			}
			else // we are not a leaf
			{
				if(destNode.leaves == null) // but the destination is?
				{
					return false;
				}
				else
				{
					// Children are compared by position, so swapped operands count as unequal.
					if(leaves.Count != destNode.leaves.Count)
						return false;
					for(int i = 0; i < leaves.Count; i++)
					{
						if(!leaves[i].HasEqualStructure(destNode.leaves[i]))
							return false;
					}
					return true;
				}
			}
		}
		
		/// <summary>
		/// Copies all parameters to a given node destination.
		/// </summary>
		/// <param name="destNode">Destination node.</param>
		public bool CopyValuesTo(CsgTreeNode destNode)
		{
			// copy parameters of own and subordinated nodes
			CsgNodeSolid thisCsgNodeSolid = this as CsgNodeSolid;
			CsgNodeSolid destCsgNodeSolid = destNode as CsgNodeSolid;
			// Solid parameters are copied only when both nodes are solids; CopyNodeParams also
			// ignores different solid types.
			if(thisCsgNodeSolid != null && destCsgNodeSolid != null)
			{
				thisCsgNodeSolid.CopyNodeParams(destCsgNodeSolid);
			}			
			CsgNodeOperation thisCsgNodeOperation = this as CsgNodeOperation;
			CsgNodeOperation destCsgNodeOperation = destNode as CsgNodeOperation;
			if(thisCsgNodeOperation != null && destCsgNodeOperation != null)
			{
				destCsgNodeOperation.Operation = thisCsgNodeOperation.Operation;
			}	
				
			// copy parameters of current node	
			destNode.name = this.name;
			destNode.transformation.CopyValuesFrom(this.transformation);

			// copy parameters of subordinated nodes
			if(leaves == null) // we are a leaf?
			{
				return (destNode.leaves == null);
			}
			else // we are not a leaf
			{
				if(destNode.leaves == null) // but the destination is?
				{
					return false;
				}
				else
				{
					if(leaves.Count != destNode.leaves.Count)
						return false;
					for(int i = 0; i < leaves.Count; i++)
					{
						// Stops at the first mismatch and leaves earlier children already copied.
						if(!leaves[i].CopyValuesTo(destNode.leaves[i]))
							return false;
					}
					return true;
				}
			}
		}

		/// <summary>
		/// Creates a list of all leaves at the lowest level.
		/// </summary>
		/// <returns>List of leaves at the lowest level.</returns>
		public List<CsgTreeNode> CollectLeafNodes()
		{
			if(IsLeaf)
			{
				// A lone leaf gives null, not an empty list.
				return null;
			}
			List<CsgTreeNode> leafNodes = new List<CsgTreeNode>();
			CollectLeafNodes(this, leafNodes);
			return leafNodes;
		}

		/// <summary>
		/// Gets the node's final absolute transformation.
		/// </summary>
		/// <returns>Final transformation.</returns>
		public Matrix4 GetFinalTransformation()
		{			
			Matrix4 finalTransformation = new Matrix4(this.transformation);
			CsgTreeNode node = this.parent;
			while(node != null)
			{
				// Multiplies in the parent transformations from the node up to the root, applying
				// the node's own first.
				finalTransformation *= node.transformation;
				node = node.parent;
			}
			return finalTransformation;
		}

		/// <summary>
		/// Centers the CSG tree's operator.
		/// </summary>
		public void CenterTree()
		{
			try
			{
				// The node is computed without texture transforms, only to get its bounds.
				Solid solid = ComputeSolid(null);
				if(solid != null)
				{
					IBounds bounds = solid.GetBounds();
					// Moves the bounding-sphere centre to the origin in local space.
					transformation.PostTranslate(-bounds.SphereCenter);
					solid.Dispose();
				}
			}
			catch(Exception x)
			{
				Logging.Log(this, x);
			}
		}

		/// <summary>
		/// Rebuilds node's solid info from a specified solid.
		/// </summary>
		/// <param name="solid">Solid to use.</param>
		public void RebuildSolidInfo(Solid solid)
		{
			try
			{
				// Null or empty solids keep the previous info.
				if(solid == null || solid.IsEmpty)
					return;

				// The old info is the reference for the face parameters of the new solid.
				List<CsgSolidInfo> absInfos = new List<CsgSolidInfo>(1);
				absInfos.Add(solidInfo);
				solidInfo = new CsgSolidInfo(solid, this);
				solidInfo.RecalcNormals();
				solidInfo.ComputeFaceParameters(absInfos, null);
				solidInfo.GetVisualizationObjectInternal();
			}
			catch(Exception x)
			{
				Logging.Log(this, x);
			}
		}

		/// <summary>
		/// Collects all material indices used by a node and all of its subordinated nodes.
		/// </summary>
		/// <param name="nodeRef">Node to check.</param>
		/// <param name="indexList">List of used material indices.</param>
		private static void CollectUsedMaterialIndices(CsgTreeNode nodeRef, List<int> indexList)
		{
			// Only leaves that are solids give indices; inner nodes only pass the list down.
			if(nodeRef.IsLeaf)
			{
				CsgNodeSolid solidNode = nodeRef as CsgNodeSolid;
				if(solidNode != null)
					solidNode.CollectUsedMaterialIndices(indexList);
			}
			else
			{
				foreach(CsgTreeNode leaf in nodeRef.leaves)
				{
					CollectUsedMaterialIndices(leaf, indexList);
				}
			}
		}

		/// <summary>
		/// Collects all leaf nodes at the lowest level.
		/// </summary>
		/// <param name="nodeRef">Node to check.</param>
		/// <param name="leafList">List of leaves at the lowest level.</param>
		private static void CollectLeafNodes(CsgTreeNode nodeRef, List<CsgTreeNode> leafList)
		{
			if(nodeRef.IsLeaf)
			{
				return;
			}
			foreach(CsgTreeNode leaf in nodeRef.leaves)
			{
				// Only lowest-level leaves are added; operation nodes are walked, never listed.
				if(leaf.IsLeaf)
				{
					leafList.Add(leaf);
				}
				else
				{
					CollectLeafNodes(leaf, leafList);
				}
			}
		}
	}
}
