/*
 * Shows the preview of a wall extension for the extend wall tool, as lines in 2D and as a geometry
 * node in 3D. Both views take the segment between moWorldPoint1 and moWorldPoint2 and ask the
 * tool's wall for the shapes to show. The 3D view moves the segment to the wall's lower level and
 * reuses one node with a fixed GUID. GetCursorHull builds the same shapes toward a given point and
 * returns their convex hull.
 */
namespace Torvolio.CaltaRa.Elements.Wall
{
	using System;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyCore.Cursors;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CyVisu;
	using Torvolio.CyVisu.Collections;
	using Torvolio.CyVisu.Geometry;
	using Torvolio.CyVisu.Public;

	public class ExtendWallCursor : Cursor, ISnapableCursor
	{
		private Vector3					moWorldPoint1;
		private Vector3					moWorldPoint2;
		/// <summary>
		/// Assigned once per cursor and given to every node it creates, so the 3D cursor keeps one
		/// identity across redraws.
		/// </summary>
		private Guid					moGuidExtensionWall		= Guid.NewGuid();
		public ExtendWallCursor(CyCore.Tools.Tool Tool)
			: base(Tool)
		{
			moWorldPoint1 = new Vector3();
			moWorldPoint2 = new Vector3();
		}

		private void CreateCursor(ExtendWallTool wallTool, Vector3 p1, Vector3 p2)
		{
			IGeometryNode cursorNode;
			// An existing 3D cursor is emptied and reused; if it is not a geometry node, nothing
			// changes.
			if (Cursor3D == null)
			{
				cursorNode = SceneManager.CreateGeometryNode();
				cursorNode.GUID = moGuidExtensionWall;
			}
			else
			{
				cursorNode = Cursor3D as IGeometryNode;
				if (cursorNode == null) return;
				cursorNode.ClearGeometry();
			}
			// Coinciding end points remove the 3D cursor.
			if (p1.NearEqual(p2))
			{
				Cursor3D = null;
				return;
			}
			Line3 cursorLine = new Line3(p1, p2);

			// Cursor3D is set only when the wall fills the node; otherwise it keeps its previous
			// value.
			if (wallTool.Wall.AddCursor3D(cursorLine, cursorNode)) Cursor3D = cursorNode;
		}

		public override void Draw(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			ExtendWallTool wallTool = Tool as ExtendWallTool;
			if (wallTool != null && wallTool.Wall != null)
			{
				if (wallTool.WallStartPoint.NearEqual(point)) return;

				Line3 cursorLine = new Line3(moWorldPoint1, moWorldPoint2);
				Lines3D.Clear();
				Poly3ExList polys = wallTool.Wall.CursorPolys(cursorLine, viewMap);
				if (polys != null)
				{
					Lines3DAddPolys(polys);
				}

				base.Draw(graphics, viewMap, new Vector3());
			}
		}

		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			ExtendWallTool wallTool = Tool as ExtendWallTool;
			if (wallTool != null && wallTool.Wall != null)
			{
				// Only X and Y of the stored points are kept; both ends are placed at the wall's
				// lower level.
				Vector2 v2Dummy = new Vector2(moWorldPoint1);
				Vector2 v2Dummy2 = new Vector2(moWorldPoint2);

				CreateCursor(wallTool, new Vector3(v2Dummy.x, v2Dummy.y, wallTool.Wall.LowerLevel), new Vector3(v2Dummy2.x, v2Dummy2.y, wallTool.Wall.LowerLevel));

				if (Cursor3D != null)
				{
					Vector3 v3Dummy = Cursor3D.GetWorldPosition();
					v3Dummy.z = wallTool.Wall.LowerLevel;
					base.Draw3D(viewMap, v3Dummy);
				}
			}
		}

		public Vector3 CurrentWallPoint1
		{
			get { return moWorldPoint1; }
		}

		public Vector3 CurrentWallPoint2
		{
			get { return moWorldPoint2; }
		}
		
		public IGeo3D GetCursorHull(Vector3 point, ViewMapGeo viewMap)
		{
			ExtendWallTool wallTool = Tool as ExtendWallTool;

			// The segment runs from the first stored point to the foot of the perpendicular from
			// point onto the wall's centre line.
			Vector3 v3Dummy = new Vector3(wallTool.Wall.CenterLine.PerpendicularPoint(point));

			Line3 cursorLine = new Line3(moWorldPoint1, v3Dummy);
			Lines3D.Clear();
			Poly3ExList polys = wallTool.Wall.CursorPolys(cursorLine, viewMap);
			if (polys == null) return null;
			Poly2ExList polys2d = new Poly2ExList();
			foreach (Poly3Ex poly3 in polys)
			{
				polys2d.Add(new Poly2Ex(poly3));
			}

			// Shapes with a total area of 0.00001 or less give no hull.
			return polys.Area > 0.00001 ? new Poly3(polys2d.ConvexHull()) : null;
		}
	}
}
