/*
 * Maps Guid keys to scene nodes; all behavior comes from Dictionary.
 */
namespace Torvolio.CyVisu.Collections
{
using System;
using System.Collections.Generic;

	using Torvolio.CyVisu.Public;

	public class SceneNodeDictionary : System.Collections.Generic.Dictionary<System.Guid,Torvolio.CyVisu.Public.ISceneNode>
	{
	}
}
