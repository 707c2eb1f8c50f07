/*
 * Draws the split marker for SplitWallTool: a short line across the hovered wall, at the mouse
 * position projected onto the wall's centre line. In 2D the line is computed in view manager
 * coordinates and XOR-drawn in device coordinates. In 3D a two-sided vertical quad rises from the
 * point's height by the wall height, built into a geometry node that is reused between frames.
 */
using System;
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;


namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    /// <summary>
    /// SplitWallCursor.
    /// </summary>
    public class SplitWallCursor : CursorChooseObject
    {
        /// <summary>
        /// One GUID for this cursor's lifetime, so each newly created node overwrites the previous
        /// one.
        /// </summary>
        readonly Guid geoNodeGuid = Guid.NewGuid();

        public SplitWallCursor(Torvolio.CyCore.Tools.Tool Tool)
            : base(Tool)
        {
        }
        /// <summary>
        /// Creates the cursor lines for the 3d view.
        /// </summary>
        /// <param name="tool"> The split wall tool.</param>
        /// <param name="point"> Current point in 3d coordinates.</param>
        private void CreateCursorLines3D(SplitWallTool tool, Vector3 point)
        {
            // The quad spans from the projected point's z up to z plus the wall height.
            double z1 = point.z, z2 = tool.CurrentWall.Props.Height;
            IGeometryNode cursorGeometry;
            if (Cursor3D == null)
            {
                cursorGeometry = SceneManager.CreateGeometryNode();
                cursorGeometry.GUID = geoNodeGuid; // Use always the same guid to force overwriting.
            }
            else
            {
                cursorGeometry = Cursor3D as IGeometryNode;

                // If the existing 3D cursor is not a geometry node, nothing is drawn.
                if (cursorGeometry == null) return;

                cursorGeometry.ClearGeometry();
            }

            Vector2 point3d = new Vector2(point);
            Vector2 v1 = new Vector2(tool.CurrentWall.Direction).Perpendiculared(), v2 = new Vector2(tool.CurrentWall.Direction).PerpendicularedRight();
            // The ends lie CursorLineLength to each side of the point, so a wall 0.2 thick gives
            // 0.6 per side and 1.2 across.
            Vector2 p1 = point3d.AddedToPoint(tool.CursorLineLength, v1), p2 = point3d.AddedToPoint(tool.CursorLineLength, v2), uv = new Vector2();
            cursorGeometry.AddVertex(p1.x, p1.y, z1, uv.x, uv.y);
            cursorGeometry.AddVertex(p2.x, p2.y, z1, uv.x, uv.y);
            cursorGeometry.AddVertex(p2.x, p2.y, z1 + z2, uv.x, uv.y);
            cursorGeometry.AddVertex(p1.x, p1.y, z1 + z2, uv.x, uv.y);
            cursorGeometry.AddFace();
            // The same quad repeated with the vertex order reversed, giving a face toward each
            // side.
            cursorGeometry.AddVertex(p2.x, p2.y, z1, uv.x, uv.y);
            cursorGeometry.AddVertex(p1.x, p1.y, z1, uv.x, uv.y);
            cursorGeometry.AddVertex(p1.x, p1.y, z1 + z2, uv.x, uv.y);
            cursorGeometry.AddVertex(p2.x, p2.y, z1 + z2, uv.x, uv.y);
            cursorGeometry.AddFace();
            Cursor3D = cursorGeometry;
        }
        public override void Draw(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            // Base drawing receives a zero point, not the mouse point.
            base.Draw(graphics, viewMap, new Vector3());
            SplitWallTool tool = Tool as SplitWallTool;
            if (tool != null && tool.CurrentWall != null)
            {
                ViewMap2D viewMap2D = viewMap as ViewMap2D;
                if (viewMap2D == null) return;
                ViewMan2D viewMan2D = viewMap2D.ViewMan2D;
                if (viewMan2D == null) return;
                // The perpendicular is built in view manager space, then converted back to world
                // and then to device coordinates.
                Vector3 perpPoint = tool.CurrentWall.CenterLine.PerpendicularPoint(point);
                Vector2 point3d = new Vector2(viewMan2D.WCtoViewManC(perpPoint));
                Vector2 v1 = new Vector2(tool.CurrentWall.Direction).Perpendiculared();
                Vector2 p1 = point3d.AddedToPoint(tool.CursorLineLength, v1), p2 = point3d.AddedToPoint(tool.CursorLineLength, v1.Inverted());
                Vector3 p3 = viewMan2D.ViewManCtoWC(new Vector3(p1)), p4 = viewMan2D.ViewManCtoWC(new Vector3(p2));
                System.Drawing.Point pD1 = ((IViewMap)viewMap).WCtoDC(p3), pD2 = ((IViewMap)viewMap).WCtoDC(p4);
                using (Torvolio.CyCore.Cursors.Cursor.GdiXorDrawing xorDrawing = new Torvolio.CyCore.Cursors.Cursor.GdiXorDrawing(graphics))
                {
                    xorDrawing.DrawLine(pD1, pD2);
                }
            }
        }
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            SplitWallTool tool = Tool as SplitWallTool;
            if (tool != null && tool.CurrentWall != null)
            {
                // 3D uses the same projected point, which also becomes the cursor position.
                Vector3 perpPoint = tool.CurrentWall.CenterLine.PerpendicularPoint(point);
                CreateCursorLines3D(tool, perpPoint);
                if (Cursor3D != null)
                {
                    Pos3D.CopyValuesFrom(perpPoint);
                    base.Draw3D(viewMap, point);
                }
            }
        }
    }
}
