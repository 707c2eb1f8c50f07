/*
 * A light node that reports a direction and otherwise inherits all LightNode state and clamping;
 * copying is limited to other directional lights.
 */
namespace Lighting
{
	using System;

	using Torvolio.CyVisu;
	using Torvolio.CyVisu.Public;


	/// <summary>
	/// A directional light.
	/// </summary>
	[Serializable]
	class DirectionalLightNode : LightNode
	{
		public DirectionalLightNode(ISceneNodeFactory creator)
			: base(creator)
		{
		}

		public override void CopyFrom(ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures)
		{
			// Checked first so a mismatched source throws before any field is overwritten.
			if((sourceNode is DirectionalLightNode) == false)
				throw new Torvolio.PrilaZo.BaseInvalidOperationException("sourceNode");

			base.CopyFrom(sourceNode, cloneMaterials, cloneTextures);
            
		}

		public override bool HasDirection
		{
			get
			{
				return true;
			}
		}
	}
}
