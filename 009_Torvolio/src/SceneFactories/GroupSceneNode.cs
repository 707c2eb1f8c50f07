using System;
using System.Linq;
using Torvolio.CyVisu.Geometry;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace SceneFactories
{
	/// <summary>
	/// Implementation of a group node, i.e. a node having child nodes which are
	/// automatically activated/deactivated when the parent node is activated/deactivated.
	/// </summary>
	[Serializable]
	class GroupSceneNode: SceneNode, IGroupNode
	{
		#region Constructors

		/// <summary>
		/// Creates a new instance
		/// </summary>
		/// <param name="creator">Factory creating the instance</param>
		public GroupSceneNode(ISceneNodeFactory creator)
			: base(creator)
		{
		}

		#endregion
		#region Properties
		/// <summary>
		/// Gets/Sets the visibility property.
		/// </summary>
		/// <remarks>
		/// Setting the visibility of the node also sets the visibility of all child nodes.
		/// </remarks>
		public override bool Visible
		{
			get
			{
				return base.Visible;
			}
			set
			{
				base.Visible = value;
				// ChildCount is read on every pass, and each child is set to the same value, so
				// nested group nodes pass it further down.
				for (int i = 0; i<ChildCount; ++i)
				{
					ISceneNode n = GetChild(i);
					if (n != null)
						n.Visible = value;
				}
			}
		}

		#endregion
		#region Methods

		/// <summary>
		/// Copies property values from another object.
		/// </summary>
		/// <param name="sourceNode">Source object</param>
		/// <param name="cloneMaterials">Flag, wether materials will be cloned or shared</param>
		/// <param name="cloneTextures">Flag, wether textures will be cloned or shared</param>
		public override void CopyFrom(ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures)
		{
			// Only group nodes are accepted as a source, so a plain node can never be copied into
			// a group.
			if (! (sourceNode is IGroupNode))
				throw new BaseInvalidOperationException("sourceNode");
			base.CopyFrom(sourceNode, cloneMaterials, cloneTextures);
		}

		/// <summary>
		/// Explodes the node, i.e. moves all child nodes into its own parent.
		/// </summary>
		/// <remarks>
		/// This method changes the node hierarchy. 
		/// </remarks>
		public virtual void Explode()
		{
			// Each child is detached from the end, so ChildCount drops by one per pass and the
			// loop ends; if reparenting did not remove the child, this would never stop.
			while (this.ChildCount > 0)
				this.GetChild(this.ChildCount - 1).Parent = this.Parent;
		}
		#endregion
	}
}
