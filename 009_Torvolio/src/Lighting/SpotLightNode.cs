/*
 * Light node that reports position, direction, cone and distance attenuation all as true; the
 * constructor only forwards the creator to LightNode.
 */
using System;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;


namespace Lighting {
	[Serializable]
	class SpotLightNode : LightNode {
		public override void CopyFrom( ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures ) {
			// Only another SpotLightNode is accepted; anything else throws before the base copy
			// runs.
			if( !( sourceNode is SpotLightNode ) ) {
				throw new BaseInvalidOperationException( "sourceNode" );
			}
			base.CopyFrom( sourceNode, cloneMaterials, cloneTextures );
		}


		public override bool HasPosition {
			get {
				return true;
			}
		}


		public override bool HasDirection {
			get {
				return true;
			}
		}


		public override bool HasCone {
			get {
				return true;
			}
		}


		public override bool HasDistanceAttenuation {
			get {
				return true;
			}
		}


		public SpotLightNode( ISceneNodeFactory creator ) : base( creator ) {
		}
	}
}
