using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using System;
using System.Runtime.InteropServices;

namespace Torvolio.Preview
{
    /// <summary>
    /// The node a snap point was added to and the point's position. No class interface is
    /// generated, so COM clients see only ISnapPointAddedEventArgs.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class SnapPointAddedEventArgs : EventArgs, ISnapPointAddedEventArgs
    {
        private ISceneNode m_Node;
        private Vector3 m_Position;

        public SnapPointAddedEventArgs(ISceneNode node, Vector3 pos)
        {
            m_Node = node;
            m_Position = pos;
        }

        public ISceneNode PickedNode
        {
            get { return m_Node; }
        }

        public Vector3 Position
        {
            get { return m_Position; }
        }

        public double PositionX
        {
            get { return m_Position != null ? m_Position.x : 0; }
        }

        public double PositionY
        {
            get { return m_Position != null ? m_Position.y : 0; }
        }

        public double PositionZ
        {
            get { return m_Position != null ? m_Position.z : 0; }
        }
    }
}
