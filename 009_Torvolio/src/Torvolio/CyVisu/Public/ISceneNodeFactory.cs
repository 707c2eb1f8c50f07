/*
 * Declares a named factory whose CreateNode returns a new ISceneNode; each node exposes its
 * factory through its Factory property.
 */
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.CyVisu.Collections;



namespace Torvolio.CyVisu.Public
{
    public interface ISceneNodeFactory
    {
        // *******************************************************************
        // Name

        string Name { get; }

        // *******************************************************************
		// CreateNode

		ISceneNode CreateNode();
	}
}
