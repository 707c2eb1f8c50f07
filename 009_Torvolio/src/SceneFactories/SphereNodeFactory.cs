using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;

namespace SceneFactories
{
	/// <summary>
	/// Creates spheres with the default 32 segments.
	/// </summary>
	class SphereNodeFactory : SceneNodeFactory
	{
		// from ISceneNodeFactory
		public override string Name { get { return "SphereNode"; } }

		// from ISceneNodeFactory
		public override ISceneNode CreateNode()
		{
			return new SphereNode(this);
		}
	}
} // end of namespace SceneFactories
