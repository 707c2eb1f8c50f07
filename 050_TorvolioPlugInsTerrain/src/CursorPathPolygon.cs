/*
 * A drawing cursor for a ToolPolygon that previews a path. It appends the cursor point to the
 * placed points, adds both the resulting polyline and its outline widened by
 * TerrainMath.ExtrudePathToPolygon to Lines3D for the base Cursor to draw, and then draws a
 * crosshair at the cursor.
 */
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using System.Collections.Generic;
using System.Drawing;

namespace Torvolio.Plugins.Terrain
{
    public class CursorPathPolygon : Cursor
    {
        /// <summary>
        /// Width passed to ExtrudePathToPolygon; it can be changed through PathWidth between draws.
        /// </summary>
        private double pathWidth = 1.0;

        public CursorPathPolygon(Tool Tool, double pathWidth)
            : base(Tool)
        {
            this.pathWidth = pathWidth;
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            Point dcPoint = viewMap.WCtoDC(point);

            ToolPolygon toolPoly = Tool as ToolPolygon;
            if (toolPoly != null && toolPoly.Poly.PointCount > 0)
            {
                Lines3D.Clear();

                Poly3 lineOfPath = new Poly3();
                lineOfPath.Points.AddRange(toolPoly.Poly.Points);
                // The live cursor point becomes the path's last vertex, so the preview follows the
                // mouse.
                lineOfPath.Points.Add(point);

                Lines3DAddPoly(TerrainMath.ExtrudePathToPolygon(lineOfPath, PathWidth));
                Lines3DAddPoly(lineOfPath);

                // Called only when the tool has at least one point; the crosshair below is drawn
                // in every case.
                base.Draw(graphics, viewMap, new Vector3());
            }

            using (GdiXorDrawing gdi = new GdiXorDrawing(graphics))
            {
                Point p1 = new Point(dcPoint.X, dcPoint.Y - 10);
                Point p2 = new Point(dcPoint.X, dcPoint.Y + 10);
                gdi.DrawLine(p1, p2);
                p1.X = dcPoint.X - 10;
                p1.Y = dcPoint.Y;
                p2.X = dcPoint.X + 10;
                p2.Y = dcPoint.Y;
                gdi.DrawLine(p1, p2);
            }
        }

        public double PathWidth
        {
            get
            {
                return pathWidth;
            }
            set
            {
                pathWidth = value;
            }
        }
    }
}
