/*
 * A drawing cursor for a ToolPolygon that previews a widened, smoothed path. It samples the placed
 * points plus the cursor with TerrainMath.CatmullRoomInterpolate, widens the result with
 * TerrainMath.ExtrudePathToPolygon by pathWidth, and puts both into Lines3D for the base Cursor to
 * draw, followed by a crosshair. With a single placed point it uses a straight two-point path
 * instead.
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
    public class CursorPathSpline : Cursor
    {
        /// <summary>
        /// Path width used for extrusion; the constructor and PathWidth both overwrite this 1.0
        /// default.
        /// </summary>
        private double pathWidth = 1.0;

        public CursorPathSpline(Tool Tool, double pathWidth)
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
                // Two points are too few for the padded interpolation below, so a straight line
                // and its extrusion are drawn; the unwidened path itself is not added here.
                if (toolPoly.Poly.PointCount == 1)
                {
                    Lines3DAddLine(new Line3(toolPoly.Poly.Points[0], point));
                    Poly3 lineOfPath = new Poly3();
                    lineOfPath.Points.Add(toolPoly.Poly.Points[0]);
                    lineOfPath.Points.Add(point);
                    Lines3DAddPoly(TerrainMath.ExtrudePathToPolygon(lineOfPath, pathWidth));
                }
                else
                {
                    Poly3 interpolPoly = new Poly3();
                    Poly3 lineOfPath = new Poly3();
                    // A padding point mirrors the second point through the first, so the first
                    // segment has a neighbour before it.
                    interpolPoly.Points.Add(toolPoly.Poly.Points[0] + (toolPoly.Poly.Points[0] - toolPoly.Poly.Points[1]));
                    interpolPoly.Points.AddRange(toolPoly.Poly.Points);
                    interpolPoly.Points.Add(point);
                    interpolPoly.Points.Add(point + (toolPoly.Poly.Points[toolPoly.Poly.Points.Count - 1] - point));
                    // Eight samples per segment, half of CursorCatmullRoomSpline's sixteen, so am
                    // steps by 0.125 from 0 to 0.875.
                    int curvePoints = 8;
                    double am;

                    double step = 1.0 / curvePoints;
                    // With three placed points, interpolPoly holds 6 points, i runs from 1 to 3,
                    // and lineOfPath gets 24 samples.
                    for (int i = 1; i < interpolPoly.PointCount - 2; i++)
                    {
                        Vector3 v1 = interpolPoly.Points[i - 1];
                        Vector3 v2 = interpolPoly.Points[i];
                        Vector3 v3 = interpolPoly.Points[i + 1];
                        Vector3 v4 = interpolPoly.Points[i + 2];
                        am = 0;
                        for (int j = 0; j < curvePoints; j++)
                        {
                            Vector3 point2 = TerrainMath.CatmullRoomInterpolate(v1, v2, v3, v4, am);
                            lineOfPath.Points.Add(point2);
                            am += step;
                        }
                    }
                    // The widened outline is built from the sampled curve, not from the raw placed
                    // points.
                    Lines3DAddPoly(TerrainMath.ExtrudePathToPolygon(lineOfPath, pathWidth));
                    Lines3DAddPoly(lineOfPath);
                }
                // Receives a zero vector rather than the cursor point once Lines3D is filled.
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
