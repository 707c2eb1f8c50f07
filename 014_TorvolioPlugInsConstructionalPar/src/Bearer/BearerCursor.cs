/*
 * Draws the placement preview for a bearer while the user drags from the tool's start point to the
 * current point. The preview is a box whose plan is the picked line widened by the wall thickness
 * and whose height is the wall height. Draw rebuilds a wire outline from six quadrilaterals in
 * Lines3D and hands it to the base cursor. Draw3D builds or reuses a scene geometry node through
 * Create3DCursorBox and positions it. Both read thickness, height, wall type, story level and
 * input mode from the BearerTool, and do nothing until the tool holds at least one point.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements;

using Torvolio.CyMath.Geo3D;

using Torvolio.PlugIns.ConstructionalParts.Wall;

using Torvolio.PlugIns.ConstructionalParts;

namespace Torvolio.PlugIns.ConstructionalParts.Bearer
{
    /// <summary>
    /// Träger-Cursor.
    /// </summary>
    public class BearerCursor : Cursor
    {
        /// <summary>
        /// Start and end of the drag that the current Cursor3D was built for; Draw3D compares the
        /// next call against them so it can skip rebuilding the node.
        /// </summary>
        private Vector3 lastStart;
        private Vector3 lastEnd;

        /// <summary>
        /// One identifier per cursor instance, stamped on each geometry node this cursor creates.
        /// </summary>
        private Guid guid = Guid.NewGuid();

        /// <summary>
        /// Both caches start null, so the first Draw3D always builds the box.
        /// </summary>
        public BearerCursor(Tool Tool) : base(Tool)
        {
            this.lastStart = null;
            this.lastEnd = null;
        }

        /// <summary>
        /// Draws the plan outline of the box as four XOR lines in device coordinates. It goes from
        /// the start corner on the perp side to the end corner on that side, across to the end
        /// corner on the perpRight side, back to the start corner on that side, and closes at the
        /// first corner. Each corner is the start or end point moved half the wall thickness along
        /// one of the two perpendiculars.
        /// </summary>
        private void UpdateCursor(GdiXorDrawing graphics, IViewMapGeo viewMap, BearerTool tool, Vector2 start, Vector2 end)
        {
            // Unit direction from start to end; the two perpendiculars built from it give the two
            // offset sides of the box.
            Vector2 normal = end.SubtractNormalized(start);
            Point p0, p1;

            Vector2 perp = normal.Perpendiculared();
            Vector2 perpRight = normal.PerpendicularedRight();

            Vector2 A1 = start.AddedToPoint(tool.WallProps.Thickness / 2, perp);
            Vector2 B1 = end.AddedToPoint(tool.WallProps.Thickness / 2, perp);

            /* draw front face */
            p0 = viewMap.WCtoDC(new Vector3(A1));
            p1 = viewMap.WCtoDC(new Vector3(B1));
            graphics.DrawLine(p0, p1);

            // B1 is reused for the corners on the perpRight side; p1 still holds the end corner on
            // the perp side, so each DrawLine continues from the previous corner.
            B1 = end.AddedToPoint(tool.WallProps.Thickness / 2, perpRight);
            p0 = viewMap.WCtoDC(new Vector3(B1));
            graphics.DrawLine(p1, p0);

            B1 = start.AddedToPoint(tool.WallProps.Thickness / 2, perpRight);
            p1 = viewMap.WCtoDC(new Vector3(B1));
            graphics.DrawLine(p0, p1);

            // A1 is projected again because p0 now holds another corner; this last line closes the
            // outline.
            p0 = viewMap.WCtoDC(new Vector3(A1));
            graphics.DrawLine(p1, p0);
        }

        /// <summary>
        /// Fills a geometry node with the six faces of the box between start and end, reusing
        /// Cursor3D when it already is a geometry node. Only x and y of start and end are used; the
        /// vertices always span from the story level up by the wall height. If Cursor3D is some
        /// other node type, the method returns and leaves it unchanged.
        /// </summary>
        private void Create3DCursorBox(BearerTool tool, Vector3 start, Vector3 end)
        {
            double d = tool.WallProps.Thickness / 2;
            double level = tool.Story.Level;
            double height = tool.WallProps.Height;

            IGeometryNode node;
            if (Cursor3D == null)
            {
                node = SceneManager.CreateGeometryNode();
                node.GUID = guid;
            }
            else
            {
                node = Cursor3D as IGeometryNode;
                if (node == null)
                {
                    return;
                }
                // Old faces are removed before new ones are added, so repeated calls do not stack
                // several boxes in one node.
                node.ClearGeometry();
            }

            // A zero-length drag leaves no box: Cursor3D is set to null, so Draw3D then skips
            // positioning and caching.
            if (start.NearEqual(end))
            {
                Cursor3D = null;
                return;
            }

            // Every vertex gets the texture coordinate (0, 0).
            Vector2 uv = new Vector2();

            // calculate box start and end points
            Vector2 s = new Vector2(start);
            Vector2 e = new Vector2(end);
            Vector2 n = e.SubtractNormalized(s);
            Vector2 perp = n.Perpendiculared();
            Vector2 perpRight = n.PerpendicularedRight();

            // Example: start (0, 0), end (4, 0) and thickness 0.3 give corners 0.15 to either side
            // of the axis, A1 and A2 at x = 0 and B1 and B2 at x = 4; which one lies on which side
            // depends on the perpendicular used.
            Vector2 A1 = s.AddedToPoint(tool.WallProps.Thickness / 2, perp);
            Vector2 A2 = s.AddedToPoint(tool.WallProps.Thickness / 2, perpRight);
            Vector2 B1 = e.AddedToPoint(tool.WallProps.Thickness / 2, perp);
            Vector2 B2 = e.AddedToPoint(tool.WallProps.Thickness / 2, perpRight);

            // calculate box vertexes
            // front face
            node.AddVertex(A2.x, A2.y, level, uv.x, uv.y);
            node.AddVertex(A2.x, A2.y, level + height, uv.x, uv.y);
            node.AddVertex(A1.x, A1.y, level + height, uv.x, uv.y);
            node.AddVertex(A1.x, A1.y, level, uv.x, uv.y);
            // Each group of four AddVertex calls is followed by AddFace, so every face of the box
            // is one quadrilateral.
            node.AddFace();

            // back face
            node.AddVertex(B2.x, B2.y, level, uv.x, uv.y);
            node.AddVertex(B2.x, B2.y, level + height, uv.x, uv.y);
            node.AddVertex(A2.x, A2.y, level + height, uv.x, uv.y);
            node.AddVertex(A2.x, A2.y, level, uv.x, uv.y);
            node.AddFace();

            // left face
            node.AddVertex(B1.x, B1.y, level, uv.x, uv.y);
            node.AddVertex(B1.x, B1.y, level + height, uv.x, uv.y);
            node.AddVertex(B2.x, B2.y, level + height, uv.x, uv.y);
            node.AddVertex(B2.x, B2.y, level, uv.x, uv.y);
            node.AddFace();

            // right face
            node.AddVertex(A1.x, A1.y, level, uv.x, uv.y);
            node.AddVertex(A1.x, A1.y, level + height, uv.x, uv.y);
            node.AddVertex(B1.x, B1.y, level + height, uv.x, uv.y);
            node.AddVertex(B1.x, B1.y, level, uv.x, uv.y);
            node.AddFace();

            // bottom
            node.AddVertex(A2.x, A2.y, level, uv.x, uv.y);
            node.AddVertex(A1.x, A1.y, level, uv.x, uv.y);
            node.AddVertex(B1.x, B1.y, level, uv.x, uv.y);
            node.AddVertex(B2.x, B2.y, level, uv.x, uv.y);
            node.AddFace();

            // top
            node.AddVertex(A2.x, A2.y, level + height, uv.x, uv.y);
            node.AddVertex(B2.x, B2.y, level + height, uv.x, uv.y);
            node.AddVertex(B1.x, B1.y, level + height, uv.x, uv.y);
            node.AddVertex(A1.x, A1.y, level + height, uv.x, uv.y);
            node.AddFace();

            // The node is stored in Cursor3D only after it holds all six faces.
            Cursor3D = node;
        }

        // Die graphics, die sich auf dem Bildschirm befinden, werden neugezeichnet
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            // The wire outline is rebuilt on each call from the tool's StartPoint to the current
            // point, and only once the tool holds at least one point.
            BearerTool tool = Tool as BearerTool;
            if ((tool != null) && (tool.Count > 0))
            {
                Vector3 start = new Vector3(tool.StartPoint);
                Vector3 end = new Vector3(point);

                Vector2 start2d = new Vector2(start);
                Vector2 end2d = new Vector2(end);

                double d = tool.WallProps.Thickness / 2;
                double level = tool.Story.Level;
                // For a solid wall the box hangs from the level below the next story at the start
                // point: its bottom is that level minus the wall height, so its top meets that
                // level.
                if (tool.WallProps.WallType == WallType.Solid)
                {
                    level = tool.Story.LevelAtPos(start2d, StoryLevelType.BelowNext_NonStructural, false) - tool.WallProps.Height;
                }
                double height = tool.WallProps.Height;

                // A drag of zero length in plan returns before Lines3D is cleared, so the previous
                // outline is left as it was.
                if (new Vector3(start2d).NearEqual(new Vector3(end2d))) return;

                // Axis mode keeps the picked line as the centre of the box. Left and Right move
                // both ends by half the thickness along one perpendicular, so the picked line
                // becomes one long face; for example, a thickness of 0.24 moves the line by 0.12.
                switch (tool.Mode)
                {
                    case WallTool.InputMode.Axis:
                        break;

                    case WallTool.InputMode.Left:
                        Vector2 lnormal = end2d.Subtracted(start2d).Normalized().PerpendicularedRight();
                        start2d.AddToPoint(d, lnormal);
                        end2d.AddToPoint(d, lnormal);
                        break;
                    case WallTool.InputMode.Right:
                        Vector2 rnormal = end2d.Subtracted(start2d).Normalized().Perpendiculared();
                        start2d.AddToPoint(d, rnormal);
                        end2d.AddToPoint(d, rnormal);
                        break;
                }
                start.x = start2d.x;
                start.y = start2d.y;
                end.x = end2d.x;
                end.y = end2d.y;

                Vector2 uv = new Vector2();
                Vector2 normal = end2d.SubtractNormalized(start2d);

                Vector2 perp = normal.Perpendiculared();
                Vector2 perpRight = normal.PerpendicularedRight();

                // Corners are built as in Create3DCursorBox, but around the possibly offset line
                // and at the level chosen above.
                Vector2 A1 = start2d.AddedToPoint(d, perp);
                Vector2 A2 = start2d.AddedToPoint(d, perpRight);
                Vector2 B1 = end2d.AddedToPoint(d, perp);
                Vector2 B2 = end2d.AddedToPoint(d, perpRight);

                // Seitenflächen
                this.Lines3D.Clear();
                Poly3 poly = new Poly3();
                poly.Points.Add(new Vector3(A2.x, A2.y, level));
                poly.Points.Add(new Vector3(A2.x, A2.y, level + height));
                poly.Points.Add(new Vector3(A1.x, A1.y, level + height));
                poly.Points.Add(new Vector3(A1.x, A1.y, level));
                this.Lines3DAddPoly(poly);

                poly = new Poly3();
                poly.Points.Add(new Vector3(B2.x, B2.y, level));
                poly.Points.Add(new Vector3(B2.x, B2.y, level + height));
                poly.Points.Add(new Vector3(A2.x, A2.y, level + height));
                poly.Points.Add(new Vector3(A2.x, A2.y, level));
                this.Lines3DAddPoly(poly);

                poly = new Poly3();
                poly.Points.Add(new Vector3(B1.x, B1.y, level));
                poly.Points.Add(new Vector3(B1.x, B1.y, level + height));
                poly.Points.Add(new Vector3(B2.x, B2.y, level + height));
                poly.Points.Add(new Vector3(B2.x, B2.y, level));
                this.Lines3DAddPoly(poly);

                poly = new Poly3();
                poly.Points.Add(new Vector3(A1.x, A1.y, level));
                poly.Points.Add(new Vector3(A1.x, A1.y, level + height));
                poly.Points.Add(new Vector3(B1.x, B1.y, level + height));
                poly.Points.Add(new Vector3(B1.x, B1.y, level));
                this.Lines3DAddPoly(poly);


                // Boden und Deckel
                poly = new Poly3();
                poly.Points.Add(new Vector3(A2.x, A2.y, level));
                poly.Points.Add(new Vector3(A1.x, A1.y, level));
                poly.Points.Add(new Vector3(B1.x, B1.y, level));
                poly.Points.Add(new Vector3(B2.x, B2.y, level));
                this.Lines3DAddPoly(poly);

                poly = new Poly3();
                poly.Points.Add(new Vector3(A2.x, A2.y, level + height));
                poly.Points.Add(new Vector3(B2.x, B2.y, level + height));
                poly.Points.Add(new Vector3(B1.x, B1.y, level + height));
                poly.Points.Add(new Vector3(A1.x, A1.y, level + height));
                this.Lines3DAddPoly(poly);

                // The outline points already hold world coordinates, and the base draw is given a
                // zero vector instead of the mouse point.
                base.Draw(graphics, viewMap, new Vector3());
            }
        }

        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            // Builds or reuses the 3D box node and places it; like Draw, this needs a BearerTool
            // with at least one point.
            BearerTool tool = Tool as BearerTool;
            if ((tool != null) && (tool.Count > 0))
            {

                Vector2 start2d = new Vector2(tool.StartPoint);
                Vector2 end2d = new Vector2(point);

                Vector3 start3d = tool.StartPoint;
                Vector3 end3d = point;

                // When the node exists and neither end of the drag has moved, the geometry is kept
                // and the node is only placed again at the current height.
                if ((Cursor3D != null) && (lastStart != null) && (lastEnd != null) &&
                    lastStart.NearEqual(start3d) && lastEnd.NearEqual(end3d))
                {
                    Vector3 cursorpos = Cursor3D.GetWorldPosition();
                    cursorpos.z = point.z;
                    // Same solid-wall rule as in Draw: z becomes the level below the next story at
                    // the start point minus the wall height.
                    if (tool.WallProps.WallType == WallType.Solid)
                    {
                        cursorpos.z = tool.Story.LevelAtPos(start2d, StoryLevelType.BelowNext_NonStructural, false) - tool.WallProps.Height;
                    }
                    base.Draw3D(viewMap, cursorpos);
                    return;
                }

                switch (tool.Mode)
                {
                    case WallTool.InputMode.Axis:
                        Create3DCursorBox(tool, new Vector3(start2d.x, start2d.y, point.z), new Vector3(end2d.x, end2d.y, point.z));
                        break;

                    case WallTool.InputMode.Left:
                        // A zero-length line has no direction to offset along, so Left and Right
                        // fall back to the Axis case, which then clears Cursor3D in
                        // Create3DCursorBox.
                        if (new Vector3(start2d).NearEqual(new Vector3(end2d))) goto case WallTool.InputMode.Axis;
                        Vector2 lnormal = end2d.Subtracted(start2d).Normalized().PerpendicularedRight();
                        start2d.AddToPoint(tool.WallProps.Thickness / 2, lnormal);
                        end2d.AddToPoint(tool.WallProps.Thickness / 2, lnormal);
                        Create3DCursorBox(tool, new Vector3(start2d.x, start2d.y, point.z), new Vector3(end2d.x, end2d.y, point.z));
                        break;
                    case WallTool.InputMode.Right:
                        if (new Vector3(start2d).NearEqual(new Vector3(end2d))) goto case WallTool.InputMode.Axis;
                        Vector2 rnormal = end2d.Subtracted(start2d).Normalized().Perpendiculared();
                        start2d.AddToPoint(tool.WallProps.Thickness / 2, rnormal);
                        end2d.AddToPoint(tool.WallProps.Thickness / 2, rnormal);
                        Create3DCursorBox(tool, new Vector3(start2d.x, start2d.y, point.z), new Vector3(end2d.x, end2d.y, point.z));
                        break;
                }




                // Cursor3D is null after a zero-length drag, so neither the cache nor the position
                // is updated then; otherwise both ends are remembered for the next call.
                if (Cursor3D != null)
                {
                    lastStart = tool.StartPoint;
                    lastEnd = point;
                    Vector3 cursorpos = Cursor3D.GetWorldPosition();
                    cursorpos.z = point.z;
                    if (tool.WallProps.WallType == WallType.Solid)
                    {
                        // In Left and Right mode start2d has already been offset at this point, so
                        // the level is looked up at the shifted start point.
                        cursorpos.z = tool.Story.LevelAtPos(start2d, StoryLevelType.BelowNext_NonStructural, false) - tool.WallProps.Height;
                    }
                    base.Draw3D(viewMap, cursorpos);
                }
            }
        }
    }
}
