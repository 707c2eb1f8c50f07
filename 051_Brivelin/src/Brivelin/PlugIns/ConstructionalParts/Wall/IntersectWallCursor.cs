/*
 * Previews a wall being drawn as a 3D box running from the IntersectWallTool's start point to its
 * end point, with its thickness and height taken from tool.Wall1. Draw3D rebuilds the box on each
 * call, reusing the geometry node already held in Cursor3D, and then draws it at that node's world
 * position with z set to the start point's z. Draw hands the base class a new Vector3 instead of
 * the given point. The constraint class accepts a point only for an IntersectWallTool and only
 * when the base chooser also accepts it.
 */
using System;
using System.Drawing;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore;
using Brivelin.CyMath;
using Brivelin.CyVisu.Public;
using Brivelin.PrilaZo.Algorithm;
using Brivelin.CyMath.Collections;

namespace Brivelin.PlugIns.ConstructionalParts.Wall
{
	#region IntersectWallCursor class
	public class IntersectWallCursor : Cursor
	{
		private Vector3	currentWallPoint1;
		private Vector3	currentWallPoint2;
		/// <summary>
		/// Each cursor instance gets its own GUID, which is assigned to any geometry node it
		/// creates.
		/// </summary>
		private Guid cursorGuid;

		public IntersectWallCursor(Tool Tool) : base (Tool)
		{
			lineWidth = 2;
			lineColor = Color.Green;

			currentWallPoint1 = null;
			currentWallPoint2 = null;
			cursorGuid = Guid.NewGuid();
		}

		/// <summary>
		/// An existing node is cleared and reused. If Cursor3D is not a geometry node, the method
		/// returns and leaves it untouched. Null or coincident points set Cursor3D to null, so the
		/// next call creates a new node.
		/// </summary>
		private void UpdateWallGeometry(IntersectWallTool tool, Vector3 startPoint, Vector3 endPoint)
		{
			IGeometryNode node;
			if (Cursor3D == null)
			{
				node = SceneManager.CreateGeometryNode();
				node.GUID = cursorGuid;
			}
			else
			{
				node = Cursor3D as IGeometryNode;
				if (node == null) return;
				node.ClearGeometry();
			}
			if (startPoint == null || endPoint == null)
			{
				Cursor3D = null;
				return;
			}
			if (startPoint.NearEqual(endPoint))
			{
				Cursor3D = null;
				return;
			}
			// Each endpoint is offset by half the wall thickness along both perpendiculars of the
			// wall direction. For example, start (0,0), end (4,0) and thickness 0.3 give corners
			// (0,±0.15) and (4,±0.15). The box base is the start point's z, so the end point's z
			// has no effect.
			double halfThickness = tool.Wall1.Props.Thickness / 2;
			double baseZ = startPoint.z;
			double height = tool.Wall1.Props.Height;
			Vector2 texCoord = new Vector2();
			Vector2 start2D = new Vector2(startPoint);
			Vector2 end2D = new Vector2(endPoint);
			Vector2 direction = end2D.SubtractNormalized(start2D);
			Vector2 leftNormal = direction.Perpendiculared();
			Vector2 rightNormal = direction.PerpendicularedRight();
			Vector2 startLeft = start2D.AddedToPoint(halfThickness, leftNormal);
			Vector2 startRight = start2D.AddedToPoint(halfThickness, rightNormal);
			Vector2 endLeft = end2D.AddedToPoint(halfThickness, leftNormal);
			Vector2 endRight = end2D.AddedToPoint(halfThickness, rightNormal);
			double topZ = baseZ + height;
			// Six four-vertex quads are emitted, each closed by AddFace: start cap, right side,
			// end cap, left side, bottom, then top.
			node.AddVertex(startRight.x, startRight.y, baseZ, texCoord.x, texCoord.y);
			node.AddVertex(startRight.x, startRight.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(startLeft.x, startLeft.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(startLeft.x, startLeft.y, baseZ, texCoord.x, texCoord.y);
			node.AddFace();
			node.AddVertex(endRight.x, endRight.y, baseZ, texCoord.x, texCoord.y);
			node.AddVertex(endRight.x, endRight.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(startRight.x, startRight.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(startRight.x, startRight.y, baseZ, texCoord.x, texCoord.y);
			node.AddFace();
			node.AddVertex(endLeft.x, endLeft.y, baseZ, texCoord.x, texCoord.y);
			node.AddVertex(endLeft.x, endLeft.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(endRight.x, endRight.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(endRight.x, endRight.y, baseZ, texCoord.x, texCoord.y);
			node.AddFace();
			node.AddVertex(startLeft.x, startLeft.y, baseZ, texCoord.x, texCoord.y);
			node.AddVertex(startLeft.x, startLeft.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(endLeft.x, endLeft.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(endLeft.x, endLeft.y, baseZ, texCoord.x, texCoord.y);
			node.AddFace();
			node.AddVertex(startRight.x, startRight.y, baseZ, texCoord.x, texCoord.y);
			node.AddVertex(startLeft.x, startLeft.y, baseZ, texCoord.x, texCoord.y);
			node.AddVertex(endLeft.x, endLeft.y, baseZ, texCoord.x, texCoord.y);
			node.AddVertex(endRight.x, endRight.y, baseZ, texCoord.x, texCoord.y);
			node.AddFace();
			node.AddVertex(startRight.x, startRight.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(endRight.x, endRight.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(endLeft.x, endLeft.y, topZ, texCoord.x, texCoord.y);
			node.AddVertex(startLeft.x, startLeft.y, topZ, texCoord.x, texCoord.y);
			node.AddFace();
			Cursor3D = node;
		}

		/// <summary>
		/// The supplied point is ignored and replaced with a new Vector3.
		/// </summary>
		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			base.Draw (graphics, viewMap, new Brivelin.CyMath.Vector3());
		}

		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			IntersectWallTool tool = Tool as IntersectWallTool;
			if (tool != null)
			{
				// The geometry is rebuilt from the tool's current points on every redraw, so it
				// follows the mouse without separate update calls.
				UpdateWallGeometry (tool, tool.WallStartPoint, tool.WallEndPoint);
				if(Cursor3D != null)
				{
					Vector3 vecP1 = Cursor3D.GetWorldPosition();
					// The height is set from the start point so the box sits at the wall's base
					// level regardless of the node's reported z.
					vecP1.z = tool.WallStartPoint.z;

					base.Draw3D (viewMap, vecP1);
				}
			}
		}
		
		public Vector3	CurrentWallPoint1
		{
			get {return currentWallPoint1;}
		}

		public Vector3	CurrentWallPoint2
		{
			get {return currentWallPoint2;}
		}
	}
	#endregion

	#region ToolConstraintIntersectWall class
	public class ToolConstraintIntersectWall : ToolConstraintChooseObject
	{
		public ToolConstraintIntersectWall()
		{
		}

		/// <summary>
		/// This returns false for a null point or a tool of another type, and in that case the base
		/// chooser is never called.
		/// </summary>
		public override bool ConstrainPoint(Tool tool, ref Vector3 point)
		{
			IntersectWallTool pTool = tool as IntersectWallTool;

			return point != null && pTool != null && base.ConstrainPoint(tool, ref point);
		}
	}
	#endregion
}
