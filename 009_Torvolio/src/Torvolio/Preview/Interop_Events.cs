/*
 * Immutable event-argument objects that carry picking and measurement results to COM clients. Each
 * class stores its constructor values in private fields and exposes them through getters.
 * Positions are offered both as a Vector3 and as separate double components, which read 0 when the
 * vector is null. ObjectPickedEventArgs also records mouse-button and modifier-key state when it
 * is built.
 */
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Torvolio.Preview
{
    /// <summary>
    /// With ClassInterfaceType.None no class interface is generated, so COM clients reach these
    /// members only through IMeasurementAddedEventArgs.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class MeasurementAddedEventArgs : EventArgs, IMeasurementAddedEventArgs
    {
        private ISceneNode m_Node1;
        private Vector3 m_Position1;
        private ISceneNode m_Node2;
        private Vector3 m_Position2;

        /// <summary>
        /// Nodes and positions are stored as given without validation, so either picked node may be
        /// null.
        /// </summary>
        public MeasurementAddedEventArgs(ISceneNode node1, Vector3 pos1, ISceneNode node2, Vector3 pos2)
        {
            m_Node1 = node1;
            m_Position1 = pos1;
            m_Node2 = node2;
            m_Position2 = pos2;
        }

        public ISceneNode PickedNode1
        {
            get { return m_Node1; }
        }

        public Vector3 Position1
        {
            get { return m_Position1; }
        }

        public double Position1X
        {
            // A null position reads as 0, so callers of the component getters cannot tell a
            // missing point from a coordinate of zero.
            get { return m_Position1 != null ? m_Position1.x : 0; }
        }

        public double Position1Y
        {
            get { return m_Position1 != null ? m_Position1.y : 0; }
        }

        public double Position1Z
        {
            get { return m_Position1 != null ? m_Position1.z : 0; }
        }

        public ISceneNode PickedNode2
        {
            get { return m_Node2; }
        }

        public Vector3 Position2
        {
            get { return m_Position2; }
        }

        public double Position2X
        {
            get { return m_Position2 != null ? m_Position2.x : 0; }
        }

        public double Position2Y
        {
            get { return m_Position2 != null ? m_Position2.y : 0; }
        }

        public double Position2Z
        {
            get { return m_Position2 != null ? m_Position2.z : 0; }
        }
    }

    [ClassInterface(ClassInterfaceType.None)]
    public class ObjectPickedEventArgs : EventArgs, IObjectPickedEventArgs
    {
        private ISceneNode m_TopNode;
        private Vector3 m_Position;
        private bool m_Snapped;
        private ISceneNode m_SubNode;
        private int _Flags;
        public ObjectPickedEventArgs(ISceneNode node, Vector3 pos, bool Snap, bool withFlags)
        {
            // The sub node is the node actually hit and the top node is its Root; a null node
            // leaves both null.
            m_SubNode = node;
            m_TopNode = node != null ? node.Root : null;
            m_Position = pos;
            m_Snapped = Snap;

            // Flags are read from the static Control state at construction, so they reflect the
            // input state when these args are created.
            _Flags = 0;
            // This is an exact comparison: with left and right pressed together, MouseButtons is
            // Left|Right and neither button flag is set.
            if (Control.MouseButtons == MouseButtons.Left)
                _Flags = _Flags | (int)CyVisuMouseEventsFlags.LeftButton;
            if (Control.MouseButtons == MouseButtons.Right)
                _Flags = _Flags | (int)CyVisuMouseEventsFlags.RightButton;
            // Modifiers are tested by mask, so a combination such as Ctrl+Shift sets both
            // ControlKey and ShiftKey.
            if ((Control.ModifierKeys & Keys.Alt) == Keys.Alt)
                _Flags = _Flags | (int)CyVisuMouseEventsFlags.AltKey;
            if ((Control.ModifierKeys & Keys.Control) == Keys.Control)
                _Flags = _Flags | (int)CyVisuMouseEventsFlags.ControlKey;
            if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)
                _Flags = _Flags | (int)CyVisuMouseEventsFlags.ShiftKey;
            // When withFlags is false, the recorded state is discarded and Flags reads 0.
            if (!withFlags)
                _Flags = 0;
        }

        public ISceneNode TopNode
        {
            get { return m_TopNode; }
        }

        public ISceneNode SubNode
        {
            get { return m_SubNode; }
        }

        public Vector3 Position
        {
            get { return m_Position; }
        }

        public bool Snapped
        {
            get { return m_Snapped; }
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
        /// <summary>
        /// DispId fixes the COM dispatch id of Flags at 8 for late-bound callers.
        /// </summary>
        [DispId(8)]
        public int Flags
        {
            get { return _Flags; }
        }

    }
}
