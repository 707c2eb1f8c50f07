using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Geometry
{
	/// <summary>
	/// Shows the drag points of an object: each point is one of the node's snap points, which the
	/// renderer marks; the points keep their tags, so a snapped point leads back to its drag data.
	/// </summary>
	public class DragpointsNode : SceneNode, IDragpointsNode
	{
		private readonly DragpointsType dragType;
		private readonly List<Vector3> dragCoordinates;
		private readonly bool closed;

		public DragpointsNode(ISceneNodeFactory creator, DragpointsType dragType, List<Vector3> points, bool closed)
			: base(creator)
		{
			this.dragType = dragType;
			this.dragCoordinates = new List<Vector3>(points);
			this.closed = closed;
			foreach (Vector3 point in points)
				SnapPoints.Add(point);
		}

		public DragpointsType DragType
		{
			get { return dragType; }
		}

		public List<Vector3> DragCoordinates
		{
			get { return dragCoordinates; }
		}

		public bool Closed
		{
			get { return closed; }
		}
	}
}
