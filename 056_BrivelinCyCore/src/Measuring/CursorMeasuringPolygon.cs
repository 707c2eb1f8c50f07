/*
 * Draws the live feedback for the polygon measuring tool. It copies the tool's polygon, adds the
 * current cursor point, turns the result into Lines3D and lets the base cursor draw it. It draws
 * only when the view map shares its view manager with the tool's start view map. In 2D view maps
 * it then adds blue arrowheads at both ends, dots at the inner vertices, a total-length label
 * rotated along the last segment and, with more than two points, an area label. The cursor owns
 * its font and releases it in Dispose.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Resources;

namespace Torvolio.CyCore.Measuring {
    // ------------------------ CursorMeasuringPolygon ------------------------------
    public class CursorMeasuringPolygon : Cursor {

        // --- constructor ---
        public CursorMeasuringPolygon(Tool tool)
            : base(tool) {
            // The font is created once for all Draw calls and released in Dispose.
            font = new Font("Arial", 12);
        }

        // --- dispose ---------
        private bool disposed = false;
        /// <summary>
        /// The disposed flag keeps the font from being disposed twice, and the finally block lets
        /// the base dispose even if that fails.
        /// </summary>
        protected override void Dispose(bool disposing) {
            try {
                if (!this.disposed) {
                    if (disposing && font != null) {
                        font.Dispose();
                    }
                }
                this.disposed = true;
            } finally {
                base.Dispose(disposing);
            }
        }

        private readonly Font font;

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point) {
            // clear 
            Lines3D.Clear();

            ToolPolygon polyT = this.Tool as ToolPolygon;
            if (polyT != null && polyT.Poly.PointCount > 0) {
                // only draw if in correct viewmap
                if ((object)viewMap.ViewMan != (object)polyT.StartViewMap.ViewMan) {
                    // nothing to draw
                    return;
                } else {
                    Lines3D.Clear();
                    // The tool's polygon is copied so that adding the cursor point does not change
                    // the points the tool has collected.
                    Poly3 poly = new Poly3(polyT.Poly);
                    poly.Points.Add(point);
                    Lines3DAddPoly(poly);
                    // draw with zero offset
                    // point should be a cursorpoint already projected
                    base.Draw(graphics, viewMap, new Vector3());
                }
            } else {
                return;
            }

            // Everything after this point is 2D-only; other view maps get just the plain lines
            // from the base draw.
            ViewMap2D viewMap2D = viewMap as ViewMap2D;
            if (viewMap2D == null || polyT.StartPoint == null) {
                return;
            }
            ViewMan2D viewman2D = viewMap2D.ViewMan as ViewMan2D;
            if (viewman2D == null) {
                return;
            }

            // last line
            Line3 line3 = (Line3)lines3D[lines3D.Count - 1];

            // calculate
            Vector2 vC = viewMap2D.DCtoViewManC(new Point(0, 0));
            // Converts 12 pixels into view-manager units. If 12 px span 0.6 units, dist is 0.6 and
            // width is 0.24, so each arrowhead is 0.6 long and 0.48 wide at its base.
            Vector2 vC2 = viewMap2D.DCtoViewManC(new Point(12, 0));   // 12 pixel scale
            double dist = vC2.x - vC.x;
            double width = 0.4 * dist;

            // arrow head 1
            Vector2 A = viewMap2D.hm(line3.p1);
            Vector2 B = viewMap2D.hm(line3.p2);
            Vector2 u = B.SubtractNormalized(A); // direction in screen
            // arrow at the end point of the line
            Vector2 arrowTip = B.AddedToPoint(dist, u.Inverted());
            Vector2 offsetOut = arrowTip.AddedToPoint(width, u.Perpendiculared());
            Vector2 offsetIn = arrowTip.AddedToPoint(width, u.PerpendicularedRight());
            Point P0 = viewMap2D.ViewManCtoDC(B);
            Point P1 = viewMap2D.ViewManCtoDC(offsetOut);
            Point P2 = viewMap2D.ViewManCtoDC(offsetIn);
            // draw
            graphics.FillPolygon(Brushes.Blue, new Point[] { P0, P1, P2 });

            // dots at the inner points
            line3 = (Line3)lines3D[0];
            // The dots go at p2 of every segment except the last, because the last segment ends at
            // the cursor. The 8x8 ellipse is shifted by 4 pixels to center it on the vertex.
            for (int count = 0; count < lines3D.Count - 1; count++) {
                Line3 l3 = (Line3)lines3D[count];
                Vector2 v2 = viewMap2D.hm(l3.p2);
                Point p = viewMap2D.ViewManCtoDC(v2) - new Size(4, 4);
                Rectangle rect = new Rectangle(p, new Size(8, 8));
                graphics.FillEllipse(Brushes.Blue, rect);
            }

            // last arrow head
            B = viewMap2D.hm(line3.p1);
            // A and B are swapped relative to the first arrowhead, so this one points outward at
            // the start of the first segment.
            A = viewMap2D.hm(line3.p2);
            u = B.SubtractNormalized(A); // direction in screen
            // arrow at the start point of the first line
            arrowTip = B.AddedToPoint(dist, u.Inverted());
            offsetOut = arrowTip.AddedToPoint(width, u.Perpendiculared());
            offsetIn = arrowTip.AddedToPoint(width, u.PerpendicularedRight());
            P0 = viewMap2D.ViewManCtoDC(B);
            P1 = viewMap2D.ViewManCtoDC(offsetOut);
            P2 = viewMap2D.ViewManCtoDC(offsetIn);
            // draw
            graphics.FillPolygon(Brushes.Blue, new Point[] { P0, P1, P2 });

            // current offset of the graphics transform in pixel
            Matrix currentTransform = graphics.Transform;
            // The current pixel offset is saved because a fresh Matrix replaces the transform
            // later, and the offset is appended back onto it.
            int offsetX = (int)currentTransform.OffsetX;
            int offsetY = (int)currentTransform.OffsetY;
            currentTransform.Dispose();

            // measurement text at the last line
            Line3 last = (Line3)lines3D[lines3D.Count - 1];
            Vector2 P1v2 = viewMap2D.hm(last.p1);
            Vector2 P2v2 = viewMap2D.hm(last.p2);
            Vector2 mid = P1v2.MidPoint(P2v2);
            StringFormat sf = new StringFormat(StringFormat.GenericTypographic);
            sf.Alignment = StringAlignment.Center;
            // The length sums every segment, including the rubber-band segment to the cursor.
            double val = 0.0;
            foreach (Line3 l3 in this.Lines3D) {
                val += l3.p1.GetDistanceTo(l3.p2);
            }
            string geoText = string.Format("{0:F3} {1}", val, "m");
            // check unit
            Unit unit = Application.Settings.Unit.Units[1];
            // When the unit settings have an entry at index 1, its formatting replaces the default
            // three-decimal text.
            if (unit != null) {
                geoText = unit.FormatValue(val, true);
            }

            // get viewmancoord in DC
            Point dispCoords = viewMap2D.ViewManCtoDC(mid);

            Matrix transform = new Matrix();
            PointF offsetPoint = new PointF(dispCoords.X, dispCoords.Y);

            Vector3 vPt1 = viewman2D.WCtoViewManC(last.p1);
            Vector3 vPt2 = viewman2D.WCtoViewManC(last.p2);
            Vector3 vec = vPt2 - vPt1;
            P1v2 = viewMap2D.hm(last.p1);
            P2v2 = viewMap2D.hm(last.p2);
            Vector2 mPt = P2v2.SubtractNormalized(P1v2);
            // The rotation depends on whether the last segment points left or right on screen;
            // both rotations pivot around the label's anchor point.
            if (mPt.x < 0) {
                transform.RotateAt((float)Util.RadiansToDegrees(Math.PI - vec.Angle), offsetPoint);
            }
            else {
                transform.RotateAt((float)Util.RadiansToDegrees(2 * Math.PI - vec.Angle), offsetPoint);
            }
            // Appended after the rotation so the rotated text still lands at the original graphics
            // offset.
            transform.Translate(offsetX, offsetY, MatrixOrder.Append);

            graphics.Transform = transform;

            // Far and Near line alignment put the length and area labels on opposite sides of the
            // same anchor point.
            sf.LineAlignment = StringAlignment.Far;
            graphics.DrawString(geoText, font, Brushes.Black, dispCoords.X, dispCoords.Y, sf);

            // now the closed poly properties
            if (polyT.Poly.PointCount > 2 ) {
                mid = P1v2.MidPoint(P2v2);
                // The area comes from the tool's fixed points only, without the cursor point, and
                // defaults to one decimal.
                val = polyT.Poly.Area;
                Poly3 closedPoly = new Poly3(polyT.Poly);
                closedPoly.Points.Add(point);
                geoText = string.Format("{0:F1} {1}", val, "m²");
                // check unit
                unit = Application.Settings.Unit.Units[10];
                if (unit != null) {
                    geoText = unit.FormatValue(val, true);
                }
                // get viewmancoord in DC
                dispCoords = viewMap2D.ViewManCtoDC(mid);

                sf.LineAlignment = StringAlignment.Near;
                graphics.DrawString(geoText, font, Brushes.Black, dispCoords.X, dispCoords.Y, sf);
            }
            sf.Dispose();
            transform.Dispose();
        }
    }
}
