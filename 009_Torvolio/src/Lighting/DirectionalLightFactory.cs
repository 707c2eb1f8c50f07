/*
 * Factory named DirectionalLight whose CreateNode builds a new DirectionalLightNode, passing
 * itself as that node's creator.
 */
using System;
using Torvolio.CyVisu.Public;

namespace Lighting {
	[Serializable]
	class DirectionalLightFactory : SceneFactories.SceneNodeFactory {
		public override string Name {
			get {
				return "DirectionalLight";
			}
		}
		public override ISceneNode CreateNode( ) {
			return new DirectionalLightNode( this );
		}
	}
}
