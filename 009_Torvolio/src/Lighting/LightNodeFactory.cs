/*
 * Factory named "BaseLight" that creates plain LightNode instances, each with every capability
 * flag false.
 */
namespace Lighting
{
	using System;

	using Torvolio.CyVisu.Public;
	using Torvolio.CyVisu;
	using SceneFactories;

	/// <summary>
	/// Base light factory.
	/// </summary>
	[Serializable]
	class LightNodeFactory : SceneNodeFactory
	{
		#region ILightFactory Members

		public override string Name
		{
			get { return "BaseLight"; }
		}

		public override ISceneNode CreateNode()
		{ return new LightNode(this); }

		#endregion
	}
}
