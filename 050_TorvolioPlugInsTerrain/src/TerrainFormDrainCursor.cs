/*
 * Draws the cursor for a point-picking tool. Once a first point exists, it shows a rubber-band
 * segment from that point to the current one, then draws an XOR crosshair at the pointer.
 */
using System.Drawing;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.Plugins.Terrain
{
    public class TerrainFormDrainCursor : Cursor
    {
        public TerrainFormDrainCursor(Tool Tool)
            : base(Tool)
        {
 
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            Point pt = viewMap.WCtoDC(point);

            ToolNPoints npointTool = Tool as ToolNPoints;

            if (npointTool != null)
            {
                if (npointTool.Points.Count > 0)
                {
                    // Clearing first leaves only the current segment, not ones from earlier moves.
                    Lines3D.Clear();

                    Lines3DAddLine(new Line3(npointTool.Points[0], point));

                    base.Draw(graphics, viewMap, new Vector3());
                }
            }

            using (GdiXorDrawing drawing = new GdiXorDrawing(graphics))
            {
                // Arms reach 10 pixels each way; at device point (100,50) the lines run
                // (100,40)-(100,60) and (90,50)-(110,50).
                Point ptA = new Point(pt.X, pt.Y - 10);
                Point ptB = new Point(pt.X, pt.Y + 10);

                drawing.DrawLine(ptA, ptB);

                ptA.X = pt.X - 10;
                ptA.Y = pt.Y;
                ptB.X = pt.X + 10;
                ptB.Y = pt.Y;

                drawing.DrawLine(ptA, ptB);
            }
        }
    }
}
