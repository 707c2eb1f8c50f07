/*
 * Factory named CylinderNode; CreateNode returns a new CylinderNode with this factory as its
 * creator.
 */
using System;
using Torvolio.CyVisu.Public;

namespace SceneFactories {
	[Serializable]
	class CylinderNodeFactory : SceneNodeFactory {
		public override string Name {
			get {
				return "CylinderNode";
			}
		}
		public override ISceneNode CreateNode( ) {
			return new CylinderNode( this );
		}
	}
}
