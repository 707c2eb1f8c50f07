using Torvolio.PrilaZo;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;

namespace SceneFactories
{
	/// <summary>
	/// Factory class for ParametricNodes
	/// </summary>
	class ParametricNodeFactory: SceneNodeFactory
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
				// "ParametricNode" for lookups to find this factory.
				return "ParametricNode";
			}
		}

		#endregion
		#region Methods	

		/// <summary>
		/// Creates a new ParametricNode
		/// </summary>
		/// <returns></returns>
		public override ISceneNode CreateNode()
		{
			ParametricNode result = new ParametricNode(this);
			// New nodes start dirty, so this builds their geometry before they are handed out.
			result.Tesselate();
			return result;
		}
		#endregion
	}
}
