using System;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;

namespace SceneFactories
{
	/// <summary>
	/// Factory class for GroupNodes
	/// </summary>
	[Serializable]
	class GroupNodeFactory: SceneNodeFactory
	{
		#region Properties
		
		/// <summary>
		/// Gets the class name of the tyoe of nodes this factory creates.
		/// </summary>
		public override string Name
		{
			get
			{
				// The returned name is the key for creating nodes by class name, so it must stay
				// "GroupNode" for lookups to find this factory.
				return "GroupNode";
			}
		}

		#endregion
		#region Methods	
		/// <summary>
		/// Creates a new GroupNode
		/// </summary>
		/// <returns></returns>
		public override ISceneNode CreateNode()
		{
			return new GroupSceneNode(this);
		}
		#endregion
	}
}
