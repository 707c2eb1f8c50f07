/*
 * Factory named "AmbientLight" whose CreateNode passes itself to each new AmbientLightNode as that
 * node's creator.
 */
namespace Lighting
{
	using System;

	using Torvolio.CyVisu.Public;
	using Torvolio.CyVisu;
	using SceneFactories;

	/// <summary>
	/// Ambient light factory.
	/// </summary>
	[Serializable]
	class AmbientLightNodeFactory : SceneNodeFactory
	{
		#region ILightFactory Members

		public override string Name
		{
			get { return "AmbientLight"; }
		}

		public override ISceneNode CreateNode()
		{ return new AmbientLightNode(this); }

		#endregion

	}
}
