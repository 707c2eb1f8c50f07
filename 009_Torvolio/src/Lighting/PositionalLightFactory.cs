/*
 * Factory named PositionalLight; each CreateNode call returns a new PositionalLightNode that
 * receives this factory as its creator.
 */
using System;
using Torvolio.CyVisu.Public;

namespace Lighting {
	[Serializable]
	class PositionalLightFactory : SceneFactories.SceneNodeFactory {
		public override string Name {
			get {
				return "PositionalLight";
			}
		}
		public override ISceneNode CreateNode( ) {
			return new PositionalLightNode( this );
		}
	}
}
