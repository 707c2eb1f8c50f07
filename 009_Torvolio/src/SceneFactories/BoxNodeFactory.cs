/*
 * Factory named BoxNode; CreateNode returns a new BoxNode with this factory as its creator.
 */
using System;
using Torvolio.CyVisu.Public;

namespace SceneFactories {
	[Serializable]
	class BoxNodeFactory : SceneNodeFactory {
		public override string Name {
			get {
				return "BoxNode";
			}
		}
		public override ISceneNode CreateNode( ) {
			return new BoxNode( this );
		}
	}
}
