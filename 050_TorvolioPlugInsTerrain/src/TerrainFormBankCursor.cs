/*
 * Draws the cursor for a bank-forming tool. When the owning point tool already has points, a 3D
 * line runs from its first point to the cursor position. An XOR crosshair is then drawn at the
 * cursor's screen position.
 */
namespace Torvolio.Plugins.Terrain
{
    using Torvolio.CyCore;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo3D;
    using System.Drawing;

    public class TerrainFormBankCursor : Cursor
    {
        public TerrainFormBankCursor(Tool Tool) : base(Tool)
        {
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            Point screenPoint = viewMap.WCtoDC(point);
            ToolNPoints tool = base.Tool as ToolNPoints;
            if ((tool != null) && (tool.Points.Count > 0))
            {
                // The line list is cleared first, so only the current rubber-band line is drawn.
                base.Lines3D.Clear();
                base.Lines3DAddLine(new Line3(tool.Points[0], point));
                base.Draw(graphics, viewMap, new Vector3());
            }
            // XOR drawing lets a second draw at the same spot erase the crosshair again.
            using (Cursor.GdiXorDrawing drawing = new Cursor.GdiXorDrawing(graphics))
            {
                // Each arm reaches 10 pixels from the center; at screen point (100,50) the
                // vertical line runs from (100,40) to (100,60), and the horizontal one from
                // (90,50) to (110,50).
                Point from = new Point(screenPoint.X, screenPoint.Y - 10);
                Point to = new Point(screenPoint.X, screenPoint.Y + 10);
                drawing.DrawLine(from, to);
                from.X = screenPoint.X - 10;
                from.Y = screenPoint.Y;
                to.X = screenPoint.X + 10;
                to.Y = screenPoint.Y;
                drawing.DrawLine(from, to);
            }
        }
    }
}
