/*
 * Factory named SpotLight; each CreateNode call returns a new SpotLightNode with this factory as
 * its creator.
 */
using System;
using Torvolio.CyVisu.Public;

namespace Lighting {
	[Serializable]
	class SpotLightFactory : SceneFactories.SceneNodeFactory {
		public override string Name {
			get {
				return "SpotLight";
			}
		}
		public override ISceneNode CreateNode( ) {
			return new SpotLightNode( this );
		}
	}
}
