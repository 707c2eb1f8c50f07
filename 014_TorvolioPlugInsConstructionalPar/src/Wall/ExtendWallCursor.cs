/*
 * Previews a wall extension between two points that the extend tool writes into it, drawing the
 * wall's cursor outline in 2D and a geometry node in 3D. The tool copies the fixed start point and
 * the projected new end into CurrentWallPoint1 and CurrentWallPoint2. Draw and Draw3D read those
 * points, and GetCursorHull supplies the hull used for snapping.
 */
using System;
using System.Drawing;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class ExtendWallCursor : Cursor, ISnapableCursor
    {
        /// <summary>
        /// Readonly only fixes the references; the tool changes the coordinates through
        /// CopyValuesFrom.
        /// </summary>
        readonly Vector3 currentWallPoint1;
        readonly Vector3 currentWallPoint2;
        readonly Guid guid;

        public ExtendWallCursor(Tool Tool)
            : base(Tool)
        {
            currentWallPoint1 = new Vector3();
            currentWallPoint2 = new Vector3();

            // One GUID per cursor instance, assigned to the 3D node when it is first created.
            guid = Guid.NewGuid();
        }

        private void UpdateCursor3D(ExtendWallTool wTool, Vector3 p1, Vector3 p2)
        {
            IGeometryNode geomNode;

            // The node is created on first use and afterwards reused with its geometry cleared; if
            // Cursor3D holds something that is not a geometry node, nothing is redrawn.
            if (Cursor3D == null)
            {
                geomNode = SceneManager.CreateGeometryNode();
                geomNode.GUID = guid;
            }
            else
            {
                geomNode = Cursor3D as IGeometryNode;
                if (geomNode == null)
                    return;
                geomNode.ClearGeometry();
            }

            // A zero-length segment drops the 3D cursor entirely.
            if (p1.NearEqual(p2))
            {
                Cursor3D = null;
                return;
            }

            Line3 cLine = new Line3(p1, p2);

            // Cursor3D is set only when the wall managed to add geometry for the segment.
            if (wTool.Wall.AddCursor3D(cLine, geomNode))
                Cursor3D = geomNode;
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            ExtendWallTool tool = Tool as ExtendWallTool;
            if (tool != null && tool.Wall != null)
            {
                // No outline is drawn while the pointer sits on the wall's start point.
                if (tool.WallStartPoint.NearEqual(point))
                    return;
                Line3 line = new Line3(currentWallPoint1, currentWallPoint2);

                Lines3D.Clear();
                Poly3ExList polys = tool.Wall.CursorPolys(line, viewMap);

                if (polys != null)
                    Lines3DAddPolys(polys);

                // The outline is already in Lines3D, so the base draws it with a zero offset.
                base.Draw(graphics, viewMap, new Vector3());
            }
        }

        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            ExtendWallTool tool = Tool as ExtendWallTool;

            if (tool != null && tool.Wall != null)
            {
                Vector2 start2D = new Vector2(currentWallPoint1);
                Vector2 end2D = new Vector2(currentWallPoint2);

                // Both points are flattened onto the wall's lower level before the 3D segment is
                // built, and the base cursor is drawn at that level too.
                UpdateCursor3D(tool, new Vector3(start2D.x, start2D.y, tool.Wall.LowerLevel),
                                new Vector3(end2D.x, end2D.y, tool.Wall.LowerLevel));

                if (Cursor3D != null)
                {
                    Vector3 pos = Cursor3D.GetWorldPosition();
                    pos.z = tool.Wall.LowerLevel;
                    base.Draw3D(viewMap, pos);
                }
            }
        }

        public Vector3 CurrentWallPoint1
        {
            get { return currentWallPoint1; }
        }

        public Vector3 CurrentWallPoint2
        {
            get { return currentWallPoint2; }
        }
        public IGeo3D GetCursorHull(Vector3 point, ViewMapGeo viewMap)
        {
            ExtendWallTool etool = Tool as ExtendWallTool;
            // The hull runs from the first point to the pointer's projection on the wall's centre
            // line, not to CurrentWallPoint2.
            Vector3 perpPoint = new Vector3(etool.Wall.CenterLine.PerpendicularPoint(point));
            Line3 line = new Line3(currentWallPoint1, perpPoint);

            Lines3D.Clear();
            Poly3ExList polys = etool.Wall.CursorPolys(line, viewMap);
            if (polys == null)
                return null;

            Poly2ExList poly2ExList = new Poly2ExList();
            foreach (Poly3Ex poly in polys)
                poly2ExList.Add(new Poly2Ex(poly));
            // Outlines with a total area of 0.00001 or less give no hull; otherwise the convex
            // hull of their 2D projections is returned.
            if (polys.Area > 0.00001)
                return new Poly3(poly2ExList.ConvexHull());
            else
                return null;
        }
    }
}
