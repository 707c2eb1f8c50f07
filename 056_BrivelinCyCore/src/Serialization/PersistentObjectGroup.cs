using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Groups;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// The content of an object group file: the objects of the group, the transformation they
	/// were saved with and the scene node that shows the group as a whole (previews, placing).
	/// </summary>
	public class PersistentObjectGroup
	{
		private List<IGroupableBaseObject> elementList;
		private Matrix4 transformation;
		private ISceneNode sceneNode;

		/// <param name="elementList">The objects of the group (the list is held, not copied).</param>
		/// <param name="transformation">The placement the objects were saved with.</param>
		/// <param name="sceneNode">The scene node of the whole group; null for none.</param>
		public PersistentObjectGroup(List<IGroupableBaseObject> elementList, Matrix4 transformation, ISceneNode sceneNode)
		{
			this.elementList = elementList ?? new List<IGroupableBaseObject>();
			this.transformation = transformation ?? new Matrix4();
			this.sceneNode = sceneNode;
		}

		public List<IGroupableBaseObject> ElementList
		{
			get { return this.elementList; }
		}

		/// <summary>
		/// The placement the objects were saved with: their coordinates are taken out of it with
		/// its inverse before the placement of the placed group is applied.
		/// </summary>
		public Matrix4 Transformation
		{
			get { return this.transformation; }
			set { this.transformation = value; }
		}

		public ISceneNode SceneNode
		{
			get { return this.sceneNode; }
			set { this.sceneNode = value; }
		}
	}
}
