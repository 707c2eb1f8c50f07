/*
 * A scene node that also holds another node, readable and settable through ReferencedNode.
 */
using System;



namespace Torvolio.CyVisu.Public
{
    public interface ISceneNodeReference: ISceneNode, ICloneable
    {
        // *******************************************************************
		// ReferencedNode

		ISceneNode ReferencedNode { get; set; }
	}
}
