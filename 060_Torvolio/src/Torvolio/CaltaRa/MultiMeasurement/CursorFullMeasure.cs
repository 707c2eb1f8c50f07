/*
 * Draws an XOR rubber-band preview for MultiFullMeasureTool. Draw works out the cursor's
 * perpendicular offset from the tool's current segment and stores the matching reference point on
 * the tool. It then calls SnapToQuotes, which draws a dimension line parallel to the whole wall
 * side through the cursor, with extension and end ticks, and SnapMargins, which adds diagonal
 * ticks for interior margins. Offsets are applied in view-manager coordinates and converted to
 * device coordinates for drawing.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Measurement;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.MultiMeasurement
{
    public class CursorFullMeasure : Cursor
    {
        #region "Construction-Destruction"

        public CursorFullMeasure(Torvolio.CyCore.Tools.Tool tool)
          : base(tool)
        {
        }

        #endregion

        #region "Methods"

        /// <summary>
        /// Draws only for interior margins: a short diagonal tick through each end of the dimension
        /// line. Other styles produce no marks.
        /// </summary>
        private void SnapMargins(GdiXorDrawing graphics, IViewMapGeo viewMap, Vector2 p1, Vector2 p2, Vector2 dir, MarginStyle margins)
        {
            var vmap2D = viewMap as ViewMap2D;
            if (vmap2D == null)
                return;
            if (margins == MarginStyle.Interior)
            {
                // The tick direction is the normalised sum of dir and its perpendicular, i.e. 45°
                // between them; the tick extends 0.075 each way from the end point.
                Vector2 toVecIn = (p1.AddedToPoint(0.25, dir)).AddedToPoint(0.25, dir.Perpendiculared()).SubtractNormalized(p1);
                var inPt1 = vmap2D.ViewManCtoWorldC(p1.AddedToPoint(0.075, toVecIn));
                var inPt2 = vmap2D.ViewManCtoWorldC(p1.AddedToPoint(0.075, toVecIn.Inverted()));
                var pt1 = vmap2D.WCtoDC(inPt1);
                var pt2 = vmap2D.WCtoDC(inPt2);
                graphics.DrawLine(pt1, pt2);
                toVecIn = (p2.AddedToPoint(0.25, dir)).AddedToPoint(0.25, dir.Perpendiculared()).SubtractNormalized(p2);
                inPt1 = vmap2D.ViewManCtoWorldC(p2.AddedToPoint(0.075, toVecIn));
                inPt2 = vmap2D.ViewManCtoWorldC(p2.AddedToPoint(0.075, toVecIn.Inverted()));
                pt1 = vmap2D.WCtoDC(inPt1);
                pt2 = vmap2D.WCtoDC(inPt2);
                graphics.DrawLine(pt1, pt2);
            }
        }

        /// <summary>
        /// Uses Tool.CurrentPoint rather than the point passed to Draw, and assumes Tool is a
        /// MultiFullMeasureTool with a current segment, which Draw checks before calling.
        /// </summary>
        private void SnapToQuotes(GdiXorDrawing graphics, IViewMapGeo viewMap, MarginStyle margins)
        {
            var vmap2D = viewMap as ViewMap2D;
            if (vmap2D == null)
                return;
            var fullMeasure = (MultiFullMeasureTool)Tool;
            // Spans the whole wall side, from its first segment's start to its last segment's end,
            // not just the current segment.
            Line2 segment = new Line2(fullMeasure.CurrentSegment.WallSide.FirstSegment.p1, fullMeasure.CurrentSegment.WallSide.LastSegment.p2);
            double mDistance = segment.PerpendicularPoint(new Vector2(Tool.CurrentPoint)).GetDistanceTo(new Vector2(Tool.CurrentPoint));
            Line2 line2 = segment.CreateParallel(mDistance);
            // If the offset went to the wrong side of the wall, the parallel is moved by twice the
            // distance in the other direction so that it passes through the cursor.
            if (!line2.OnLineSegmentEx(new Vector2(Tool.CurrentPoint)))
                line2 = line2.CreateParallel(-mDistance * 2.0);

            Vector2 p1 = vmap2D.WorldCtoViewManC(new Vector3(line2.p1));
            Vector2 p2 = vmap2D.WorldCtoViewManC(new Vector3(line2.p2));
            Vector2 vec1 = p2.SubtractNormalized(p1);
            // The dimension line is drawn 0.15 longer at each end.
            Vector3 inPt1 = vmap2D.ViewManCtoWorldC(p1.AddedToPoint(0.15, vec1.Inverted()));
            Vector3 inPt2 = vmap2D.ViewManCtoWorldC(p2.AddedToPoint(0.15, vec1));
            var pt1 = vmap2D.WCtoDC(inPt1);
            var pt2 = vmap2D.WCtoDC(inPt2);
            graphics.DrawLine(pt1, pt2);
            // End ticks run 0.25 to each side, perpendicular to the line, at both ends.
            inPt1 = vmap2D.ViewManCtoWorldC(p1.AddedToPoint(0.25, vec1.PerpendicularedRight()));
            inPt2 = vmap2D.ViewManCtoWorldC(p1.AddedToPoint(0.25, vec1.Perpendiculared()));
            pt1 = vmap2D.WCtoDC(inPt1);
            pt2 = vmap2D.WCtoDC(inPt2);
            graphics.DrawLine(pt1, pt2);
            inPt1 = vmap2D.ViewManCtoWorldC(p2.AddedToPoint(0.25, vec1.PerpendicularedRight()));
            inPt2 = vmap2D.ViewManCtoWorldC(p2.AddedToPoint(0.25, vec1.Perpendiculared()));
            pt1 = vmap2D.WCtoDC(inPt1);
            pt2 = vmap2D.WCtoDC(inPt2);
            graphics.DrawLine(pt1, pt2);
            this.SnapMargins(graphics, viewMap, p1, p2, vec1, margins);
        }

        /// <summary>
        /// Draws nothing unless the view is 2D, the tool has a current segment, and the view shares
        /// the view manager where the measurement started.
        /// </summary>
        public override void Draw(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            ViewMap2D vmap2D = viewMap as ViewMap2D;
            if (vmap2D == null)
                return;
            base.Draw(graphics, viewMap, point);
            // The converted device point is not used.
            viewMap.WCtoDC(point);
            var fullMeasure = Tool as MultiFullMeasureTool;
            if (fullMeasure != null)
            {
                if (fullMeasure.CurrentSegment == null || viewMap.ViewMan != fullMeasure.StartViewMap.ViewMan)
                    return;
                using (var graphicsXorDrawing = new GdiXorDrawing(graphics))
                {
                    Vector3 inPt1 = new Vector3(fullMeasure.CurrentSegment.p1);
                    Vector3 inPt2 = new Vector3(fullMeasure.CurrentSegment.p2);
                    var pt1 = vmap2D.WorldCtoViewManC(inPt1);
                    var pt2 = vmap2D.WorldCtoViewManC(inPt2);
                    var ptPos = vmap2D.WorldCtoViewManC(point);
                    // A line through the cursor parallel to the segment is intersected with a
                    // perpendicular through pt2. The distance from pt2 to the hit is the cursor's
                    // offset from the segment. Example: segment (0,0)-(4,0), cursor (2,3): lines
                    // y=3 and x=4 meet at (4,3), so the distance is 3.
                    Vector2 normVec = pt2.SubtractNormalized(pt1);
                    var pt3 = ptPos.AddedToPoint(1.0, normVec);
                    Vector2 normVec2;
                    // The normal is chosen by the side the cursor is on, so the offset is applied
                    // towards that side.
                    if (ptPos.OnLeftSide(pt1, pt2))
                        normVec2 = normVec.Perpendiculared();
                    else
                        normVec2 = normVec.PerpendicularedRight();
                    normVec2.Normalize();
                    var pt4 = pt2.AddedToPoint(1.0, normVec2);
                    Intersection2.LineIntersectionResult lineIntersectionResult = Intersection2.IntersectionTwoLines(ptPos, pt3, pt2, pt4);
                    if (lineIntersectionResult.Hit)
                    {
                        double dist = pt2.Subtracted(lineIntersectionResult.IntersectionPoint).Length;
                        // Stored in view-manager coordinates: pt1 moved by the offset along the
                        // normal, e.g. (0,0) moved 3 along the normal in the example above.
                        fullMeasure.RefMeasurePoint = new Vector3(pt1.AddedToPoint(dist, new Vector2(normVec2)));
                        this.SnapToQuotes(graphicsXorDrawing, viewMap, MarginStyle.Interior);
                    }
                }
            }
        }

        #endregion
    }
}
