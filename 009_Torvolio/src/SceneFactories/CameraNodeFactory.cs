/*
 * Factory named BaseCamera whose CreateNode returns a new CameraNode created with this factory.
 */
using System;
using Torvolio.CyVisu.Public;

namespace SceneFactories {
	[Serializable]
	class CameraNodeFactory : SceneNodeFactory {
		public override string Name {
			get {
				return "BaseCamera";
			}
		}
		public override ISceneNode CreateNode( ) {
			return new CameraNode( this );
		}
	}
}
