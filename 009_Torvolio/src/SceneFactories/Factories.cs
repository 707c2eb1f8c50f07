using System;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Geometry;

namespace SceneFactories
{
	/// <summary>
	/// Factory for plain scene nodes. Name identifies the node kind, and each CreateNode call
	/// returns a new node owned by the caller.
	/// </summary>
	[Serializable]
	class SceneNodeFactory : ISceneNodeFactory
	{
		// from ISceneNodeFactory
		public virtual string Name { get { return "SceneNode"; } }

		// from ISceneNodeFactory
		public virtual ISceneNode CreateNode()
		{
			return new SceneNode(this);
		}
	}

	/// <summary>
	/// A node that forwards geometry, material and snap queries to another node. It can hold no
	/// children, and every forwarded member throws while nothing is attached.
	/// </summary>
	class SceneNodeReference : SceneNode, ISceneNodeReference
	{
		private ISceneNode referencedNode;

		/// <summary>
		/// Setting a new target disposes the previous one, so the reference owns the node it points
		/// at. Setting the same value again is a no-op, which keeps the current target from being
		/// disposed.
		/// </summary>
		public virtual ISceneNode ReferencedNode
		{
			get { return referencedNode; }
			set
			{
				// A reference to a reference is collapsed one level to that reference's target.
				// Chains longer than one level are not followed further.
				if (value != null && value is ISceneNodeReference)
					value = ((ISceneNodeReference)value).ReferencedNode;
				if (referencedNode == value) return;
				if (referencedNode != null)
				{
					// The field is cleared before disposal so that anything DisposeSceneNode reads
					// back through this reference does not see a node that is being torn down.
					ISceneNode node = referencedNode;
					referencedNode = null;
					SceneManager.DisposeSceneNode(node);
				}
				referencedNode = value;
				// Bounds are derived from the target, so they become stale whenever the target
				// changes.
				InvalidateBounds(true);
			}
		}

		#region ISceneNodeReference Members

		/// <summary>
		/// Makes this node a copy of the given source node.
		/// </summary>
		public override void CopyFrom(ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures)
		{
			// Only another reference can be copied. Any other node kind throws before this node's
			// state is touched.
			if (!(sourceNode is ISceneNodeReference))
				throw new BaseInvalidOperationException("sourceNode");
			base.CopyFrom(sourceNode, cloneMaterials, cloneTextures);
			// Goes through the property setter, so any node this reference already holds is
			// disposed, and the copy ends up pointing at the same target as the source.
			ReferencedNode = ((ISceneNodeReference)sourceNode).ReferencedNode;
		}

		#endregion

		#region ISceneNode Members

		/// <summary>
		/// Gets the number of child nodes
		/// </summary>
		public override int ChildCount
		{
			get { throw new BaseNotSupportedException("References may not have children"); }
		}

		/// <summary>
		/// Gets the bounds of this node in local coordinates
		/// </summary>
		/// <remarks>
		/// The bounds define a rectangular structure that comprises the whole node 
		/// geometry in local coordinates.<br/>
		/// To get the geometry bounds in parent coordinates call the Bounds property.
		/// </remarks>
		/// <seealso cref="Bounds"/>
		public override IBounds LocalBounds
		{
            // A detached reference throws instead of reporting empty bounds, so callers must
            // attach a node before asking for its bounds.
            get {return referencedNode == null ? throw new BaseNullReferenceException("There is no object attached to this reference") : referencedNode.LocalBounds; }
		}

		/// <summary>
		/// Gets a value indicating whether when setting this to true, the Draw method would actually do something.
		/// In other words, it has meaningful geometry.
		/// </summary>
		/// <remarks>Scene visitors may check this property to see whether to continue traversing this subtree.</remarks>
		public override bool Drawable
		{
			get { return referencedNode == null ? throw new BaseNullReferenceException("There is no object attached to this reference") : referencedNode.Drawable; }
		}

		/// <summary>
		/// Gets the display list built for drawing this node
		/// </summary>
		public override IDisplayList DisplayList
		{
			get { return referencedNode == null ? throw new BaseNullReferenceException("There is no object attached to this reference") : referencedNode.DisplayList; }
		}

		/// <summary>
		/// Gets/sets the material to be used for drawing this node
		/// </summary>
		public override IMaterial Material
		{
			get { return referencedNode == null ? throw new BaseNullReferenceException("There is no object attached to this reference") : referencedNode.Material; }
            // Writes go straight through to the shared target, so every reference to the same node
            // sees the new material.
            set
            {
                if (referencedNode == null)
                    throw new BaseNullReferenceException("There is no object attached to this reference");
                referencedNode.Material = value;
            }
		}

		/// <summary>
		/// Gets/sets the z coordinate in point space to be used for snapping when the node has no snap points of it's own.<br/>
		/// For nodes with snap points, snapping is always done to those points.
		/// </summary>
		public override double DefaultZ
		{
            get { return referencedNode == null ? throw new BaseNullReferenceException("There is no object attached to this reference") : referencedNode.DefaultZ; }
            // Like Material, this changes the shared target rather than the reference itself.
            set
            {
                if (referencedNode == null)
                    throw new BaseNullReferenceException("There is no object attached to this reference");
                referencedNode.DefaultZ = value;
            }
		}

		/// <summary>
		/// Gets a value indicating whether there are defined any snap points
		/// </summary>
		public override bool HasSnapPoints
		{
			get { return referencedNode == null ? throw new BaseNullReferenceException("There is no object attached to this reference") : referencedNode.HasSnapPoints; }
		}

		/// <summary>
		/// Gets the snap points associated with this node
		/// </summary>
		public override Torvolio.CyMath.Collections.IVector3List SnapPoints
		{
			get { return referencedNode == null ? throw new BaseNullReferenceException("There is no object attached to this reference") : referencedNode.SnapPoints; }
		}

		/// <summary>
		/// Gets the child node at the specified index
		/// </summary>
		public override ISceneNode GetChild(int index)
		{
			throw new BaseNotSupportedException("References may not have children");
		}

		/// <summary>
		/// Adds the specified child node
		/// </summary>
		/// <returns>The index at which the child node was added</returns>
		public override int AddChild(ISceneNode node)
		{
			throw new BaseNotSupportedException("References may not have children");
		}

		/// <summary>
		/// Removes the specified child node
		/// </summary>
		public override void RemoveChild(ISceneNode node)
		{
			throw new BaseNotSupportedException("References may not have children");
		}

		/// <summary>
		/// Removes all child nodes
		/// </summary>
		public override void RemoveChildren()
		{
			throw new BaseNotSupportedException("References may not have children");
		}

		/// <summary>
		/// Finds the index of the specified child node
		/// </summary>
		/// <returns>The index found or -1 if the specified node was not found</returns>
		public override int FindChild(ISceneNode node)
		{
			throw new BaseNotSupportedException("References may not have children");
		}
		#endregion

		#region Constructors

		/// <summary>
		/// The node starts with no target, so every forwarded member throws until ReferencedNode is
		/// set.
		/// </summary>
		public SceneNodeReference(ISceneNodeFactory creator)
			: base(creator)
		{ }
		#endregion
	}

	/// <summary>
	/// Factory for reference nodes. The nodes it creates start detached.
	/// </summary>
	class SceneNodeReferenceFactory : ISceneNodeFactory
	{
		// from ISceneNodeFactory
		public virtual string Name { get { return "SceneNodeReference"; } }

		// from ISceneNodeFactory
		public virtual ISceneNode CreateNode()
		{
			return new SceneNodeReference(this);
		}
	}

} // end of namespace SceneFactories
