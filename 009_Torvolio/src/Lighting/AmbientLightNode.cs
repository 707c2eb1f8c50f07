/*
 * A light node that always reports an ambient component and otherwise keeps every LightNode
 * behaviour; it copies only from another ambient light.
 */
namespace Lighting
{
	using System;

    using Torvolio.CyVisu;
	using Torvolio.CyVisu.Public;


	/// <summary>
	/// The global light object.
	/// </summary>
	[Serializable]
	class AmbientLightNode : LightNode
	{
		public AmbientLightNode(ISceneNodeFactory creator)
			: base(creator)
		{
		}
		public override void CopyFrom(ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures)
		{
			// Rejects any other light type before the base copy touches a field.
			if((sourceNode is AmbientLightNode) == false)
				throw new Torvolio.PrilaZo.BaseInvalidOperationException("sourceNode");

			base.CopyFrom(sourceNode, cloneMaterials, cloneTextures);
		}

		public override bool HasAmbient
		{
			get
			{
				return true;
			}
		}
	}
}
