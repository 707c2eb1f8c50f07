/*
 * Light node reporting a position and distance attenuation; its creator goes straight to
 * LightNode, and CopyFrom checks the source type first.
 */
using System;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;


namespace Lighting {
	[Serializable]
	class PositionalLightNode : LightNode {
		public override void CopyFrom( ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures ) {
			// Other node types, including other lights, throw before base copying changes
			// anything.
			if( !( sourceNode is PositionalLightNode ) ) {
				throw new BaseInvalidOperationException( "sourceNode" );
			}
			base.CopyFrom( sourceNode, cloneMaterials, cloneTextures );
		}


		public override bool HasPosition {
			get {
				return true;
			}
		}


		public override bool HasDistanceAttenuation {
			get {
				return true;
			}
		}


		public PositionalLightNode( ISceneNodeFactory creator ) : base( creator ) {
		}
	}
}
