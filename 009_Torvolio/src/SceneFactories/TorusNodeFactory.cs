using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;

namespace SceneFactories
{
	/// <summary>
	/// Creates tori with the default radii and counts.
	/// </summary>
	class TorusNodeFactory : SceneNodeFactory
	{
		// from ISceneNodeFactory
		public override string Name { get { return "TorusNode"; } }

		// from ISceneNodeFactory
		public override ISceneNode CreateNode()
		{
			return new TorusNode(this);
		}
	}
} // end of namespace SceneFactories
