using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace SceneFactories
{
	/// <summary>
	/// Factory class for MaterialPreviewNodes
	/// </summary>
	class MaterialPreviewNodeFactory: SceneNodeFactory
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
				// "MaterialPreviewNode" for lookups to find this factory.
				return "MaterialPreviewNode";
			}
		}

		#endregion
		#region Methods	

		/// <summary>
		/// Creates a new MaterialPreviewNode
		/// </summary>
		/// <returns></returns>
		public override ISceneNode CreateNode()
		{
			return new MaterialPreviewNode(this);
		}
		#endregion
	}
}
