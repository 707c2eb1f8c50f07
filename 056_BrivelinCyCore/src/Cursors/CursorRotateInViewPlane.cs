/*
 * Draws a rotation preview within the plane of a 2D view, and only in the view where the tool
 * started. The first drawn frame caches the outlines of the tool's transformable objects as
 * segments in view-manager coordinates. Each frame rotates these about the tool's 2D start point
 * around the Z axis by the tool's angle, converts them to pixels, and draws each distinct pixel
 * segment. It also draws a cross wire, the two legs of the angle and an arc. Draw3D draws nothing.
 */
namespace Torvolio.CyCore.Cursors {
    using System;
    using System.Drawing;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyVisu.Public;

    /// <summary>
    /// Cursor for rotation tool
    /// </summary>
    public class CursorRotateInViewPlane : CursorStandard {

        /// <summary>
        /// Outline segments in view-manager coordinates, filled when empty on the first drawn frame
        /// and reused afterwards; nothing in this class empties it.
        /// </summary>
        Line2List lines = new Line2List();

        public CursorRotateInViewPlane(Tool tool) : base(tool, CursorType.None) {
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point) {
            if (graphics == null || viewMap == null || point == null)
                return;

            // Other views show nothing, not even the cross wire.
            if (viewMap != tool.StartViewMap)
                return;

            using (Cursor.GdiXorDrawing gdixor = new Cursor.GdiXorDrawing(graphics, this.lineWidth, this.lineColor)) {
                Point pc = viewMap.WCtoDC(point);
                ViewMap2D viewMap2D = viewMap as ViewMap2D;
                // Only 2D views are handled, since both the outlines and the coordinate
                // conversions below come from the 2D view and its view manager.
                if (viewMap2D == null)
                    return;
                ViewMan2D viewMan2D = viewMap2D.ViewMan2D;
                if (viewMan2D == null)
                    return;
                ToolRotateInViewPlane tool = this.tool as ToolRotateInViewPlane;
                if (tool != null) {
                    switch (tool.State) {
                        default:
                            if (tool.StartPoint2D == null)
                                return;
                            Vector3 p1 = new Vector3(tool.StartPoint2D);
                            double angle = tool.CalculateAngle(point);
                            Matrix4 moveMatrix = new Matrix4();
                            // Rotation about the Z axis keeps the segments in the view plane; the
                            // translations by -p1 and +p1 make the start point the pivot.
                            moveMatrix.InitAxisRotated(new Vector3(0, 0, 1), -angle);

                            moveMatrix.PreTranslate(p1.Inverted());
                            moveMatrix.PostTranslate(p1);
                            if (this.lines.Count == 0) {
                                foreach (BaseObject bo in tool.TransformableObjects) {
                                    Poly2 poly = bo.GetPoly2D(viewMan2D);
                                    // Closes each outline: index i2 wraps to 0 after the last
                                    // point, so 4 points give the edges 0-1, 1-2, 2-3 and 3-0.
                                    for (int i = 0; i < poly.PointCount; i++) {
                                        int i2 = i + 1;
                                        if (i2 >= poly.PointCount)
                                            i2 = 0;
                                        Vector2 p2 = poly.Points[i];
                                        Vector2 p3 = poly.Points[i2];
                                        int il = lines.Add(new Line2(p2.x, p2.y, p3.x, p3.y));
                                    }
                                }
                            }// if (lines.Count == 0)
                            // Rebuilt every frame; two segments that land on the same pixels are
                            // drawn only once.
                            LinePixList linesPix = new LinePixList();
                            foreach (Line2 l in lines) {
                                Vector2 p2 = new Vector2(l.p1);
                                Vector2 p3 = new Vector2(l.p2);
                                p2.Transform(moveMatrix);
                                p3.Transform(moveMatrix);
                                Point sp = viewMap2D.ViewManCtoDC(p2);
                                Point ep = viewMap2D.ViewManCtoDC(p3);
                                LinePix lp = new LinePix(sp.X, sp.Y, ep.X, ep.Y);
                                bool found = false;
                                foreach (LinePix l1 in linesPix) {
                                    found = l1.Equals(lp);
                                    if (found)
                                        break;
                                }
                                if (!found)
                                    linesPix.Add(lp);
                            }
                            foreach (LinePix line in linesPix)
                                gdixor.DrawLine(line.p1, line.p2);
                            // Cross wire of 10 pixels to each side of the cursor.
                            Point p1PointC = new Point(pc.X, pc.Y - 10);
                            Point p2PointC = new Point(pc.X, pc.Y + 10);
                            gdixor.DrawLine(p1PointC, p2PointC);
                            p1PointC.X = pc.X - 10; p1PointC.Y = pc.Y;
                            p2PointC.X = pc.X + 10; p2PointC.Y = pc.Y;
                            gdixor.DrawLine(p1PointC, p2PointC);
                            // Linie vom StartPoint zum Cursorpunkt
                            Vector2 p01 = new Vector2(tool.StartPoint2D);
                            Vector2 pr = viewMap2D.L(point);
                            Point p01PC = viewMap2D.ViewManCtoDC(tool.StartPoint2D);
                            gdixor.DrawLine(p01PC, pc);
                            // The radius is measured in view-manager coordinates, from the start
                            // point to the cursor point after conversion by L.
                            double radius = p01.GetDistanceTo(pr);
                            // The end of the zero-angle leg, at the same radius along the tool's
                            // 2D base axis.
                            Point pNull = viewMap2D.ViewManCtoDC(p01 + tool.BaseAxis2D * radius);
                            gdixor.DrawLine(pNull, p01PC);
                            // The arc lies at 0.75 of the radius, so a radius of 40 gives an arc
                            // radius of 30, inside both legs.
                            Circle2 circ = new Circle2(p01, radius * 0.75);
                            Vector2 c1 = null, c2 = null;
                            circ.GetCorners(ref c1, ref c2);
                            Point sp1 = viewMap2D.ViewManCtoDC(c1);
                            Point sp2 = viewMap2D.ViewManCtoDC(c2);
                            Point a1 = pNull;
                            Point a2 = pc;
                            // The arc spans the directions to the cursor and to the zero-angle
                            // point, within the circle's corner box.
                            gdixor.DrawArc(sp1, sp2, a2, a1);
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Method to draw the visual cursor object in 3D-mode.
        /// </summary>
        /// <param name="point">Reference point of cursor</param>
        /// <param name="viewMap">Area of view which is to draw</param>
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point) {
        }
    }
}
