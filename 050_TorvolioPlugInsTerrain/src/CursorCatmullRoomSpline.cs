/*
 * A drawing cursor for a ToolPolygon that previews a smooth curve through the points placed so far
 * and on to the current cursor position. With one placed point it draws a straight line instead.
 * The curve is sampled with TerrainMath.CatmullRoomInterpolate, handed to the base Cursor through
 * Lines3D, and a crosshair is then drawn at the cursor.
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
    public class CursorCatmullRoomSpline : Cursor
    {
        public CursorCatmullRoomSpline(Tool Tool)
            : base(Tool)
        {

        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            Point dcPoint = viewMap.WCtoDC(point);

            ToolPolygon toolPoly = Tool as ToolPolygon;
            if (toolPoly != null && toolPoly.Poly.PointCount > 0)
            {
                // Emptied on each call so that base.Draw receives only the lines built from the
                // current cursor point.
                Lines3D.Clear();
                if (toolPoly.Poly.PointCount == 1)
                {
                    Lines3DAddLine(new Line3(toolPoly.Poly.Points[0], point));
                }
                else
                {
                    Poly3 poly1 = new Poly3();
                    Poly3 poly2 = new Poly3();
                    // Puts a padding point before the first placed point, mirroring the second
                    // point through the first, so that the first segment has a preceding
                    // neighbour.
                    poly1.Points.Add(toolPoly.Poly.Points[0] + (toolPoly.Poly.Points[0] - toolPoly.Poly.Points[1]));
                    poly1.Points.AddRange(toolPoly.Poly.Points);
                    poly1.Points.Add(point);
                    poly1.Points.Add(point + (toolPoly.Poly.Points[toolPoly.Poly.Points.Count - 1] - point));
                    int curvePoints = 16;
                    double am;
                    double step = 1.0 / curvePoints;
                    // Each pass samples one segment between Points[i] and Points[i+1]. With two
                    // placed points, poly1 holds 5 points, the loop runs for i = 1 and 2, and it
                    // yields 32 samples at am = 0, 0.0625, up to 0.9375, so am = 1 is never
                    // sampled.
                    for (int i = 1; i < poly1.PointCount - 2; i++)
                    {
                        Vector3 v1 = poly1.Points[i - 1];
                        Vector3 v2 = poly1.Points[i];
                        Vector3 v3 = poly1.Points[i + 1];
                        Vector3 v4 = poly1.Points[i + 2];
                        am = 0;
                        for (int j = 0; j < curvePoints; j++)
                        {
                            Vector3 point2 = TerrainMath.CatmullRoomInterpolate(v1, v2, v3, v4, am);
                            poly2.Points.Add(point2);
                            am += step;
                        }
                    }
                    Lines3DAddPoly(poly2);
                }
                base.Draw(graphics, viewMap, new Vector3());
            }

            // The 20-pixel crosshair is drawn on every call, even when the tool has no points.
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
    }
}
