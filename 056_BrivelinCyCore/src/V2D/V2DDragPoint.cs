/*
 * Shows a drag handle of a DragPoint in a 2D view and lets it be hit-tested and snapped to. Init
 * builds a tiny square contour around the drag point's first link point. That contour serves the
 * bounding box, GetLines, snapping, selection and Transform. Drawing instead works in device
 * pixels around the drag point's center: a square, a rotated octagon or an offset thick line,
 * chosen by the drag point type, plus a red outline when selected. The flagged Draw temporarily
 * rewrites the fill and line colors for highlight or pale modes and restores them in a finally
 * block.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyPlugIn;
using Torvolio.CyCore.Dragging;

namespace Torvolio.CyCore.V2D
{
	[Serializable]
	public class V2DDragPoint : V2DObject
	{
		/// <summary>
		/// The handle being shown; when null, Init leaves poly empty, the bounding box is the zero
		/// box and Draw returns early.
		/// </summary>
		private DragPoint dragPoint = null;
		private double size = 0.1;
		/// <summary>
		/// Brush and pen source; its FillColor is overwritten and restored around each flagged Draw
		/// call.
		/// </summary>
		protected FillProperties fillProperties;
		protected LineProperties lineProperties;
		/// <summary>
		/// World-coordinate geometry built by Init and moved by Transform; Draw does not read it
		/// and works from the drag point's center instead.
		/// </summary>
		protected Poly2Ex poly;

        #region Constructors & Destructors

        public V2DDragPoint(DragPoint dp, double size, FillProperties fillProperties, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags)
			: base(behaviorFlags)
		{
            // Init runs last in each constructor because it reads dragPoint to build poly.
            dragPoint = dp;
            this.size = size;
			this.fillProperties = fillProperties;
			this.lineProperties = lineProperties;
            Init();
		}

        /// <summary>
        /// Copy constructor; poly is rebuilt by Init from the drag point rather than copied, so a
        /// Transform applied to the source's poly is not carried into the copy.
        /// </summary>
        public V2DDragPoint(V2DDragPoint source)
            : base(source)
        {
            dragPoint = source.dragPoint;
            size = source.size;
            fillProperties = source.fillProperties;
            lineProperties = source.lineProperties;
            Init();
        }

        // serialization-deserialization
        protected V2DDragPoint(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // Only the two property objects are read back; dragPoint is not restored and stays
            // null, so Init below leaves poly empty.
            this.fillProperties = (FillProperties)info.GetValue("fillprops", typeof(FillProperties));
            this.lineProperties = (LineProperties)info.GetValue("lineprops", typeof(LineProperties));

            Init();
        }

        #endregion

        /// <summary>
        /// Replaces poly with a new instance on each call, so it holds at most one contour.
        /// </summary>
        private void Init()
        {
            poly = new Poly2Ex();

            if (this.dragPoint != null)
            {
                // Edge handles (change_edge_coordinates) and drag points without a first link
                // point get no contour, so they have the zero bounding box, no lines and nothing
                // to snap or select.
                if (dragPoint.LinkPoint1 != null && dragPoint.Type != DragPoint.eType.change_edge_coordinates)
                {
                    // With LinkPoint1 at (2, 3) the square spans 1.9995 to 2.0005 in x and 2.9995
                    // to 3.0005 in y; the fifth point repeats the first so the outline returns to
                    // its start.
                    double delta = 0.0005;

                    Vector3 c = dragPoint.LinkPoint1;
                    Poly2 p = new Poly2();
                    p.AddPoint(new Vector2(c.x - delta, c.y - delta));
                    p.AddPoint(new Vector2(c.x + delta, c.y - delta));
                    p.AddPoint(new Vector2(c.x + delta, c.y + delta));
                    p.AddPoint(new Vector2(c.x - delta, c.y + delta));
                    p.AddPoint(new Vector2(c.x - delta, c.y - delta));
                    this.poly.AddContour(p);
                }
            }
        }

        #region Bounding Box
        /// <summary>
        /// Returns a degenerate box at the origin when there is no drag point or no contour;
        /// otherwise the box of the link-point square.
        /// </summary>
        public override V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap)
		{
            if (dragPoint == null || poly.ContourCount < 1)
            {
                return new V2DBoundingBox(new BBox2(0, 0, 0, 0));
            }
            else
            {
			    V2DBoundingBox bb = new V2DBoundingBox(poly.GetBBox());
			    return bb;
            }
        }

		/// <summary>
		/// Grows the world box by 0.05 on each side, then inflates it by the line width scaled to
		/// the view, so the drawn handle and its outline fit inside.
		/// </summary>
		public override V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			// get world-coord bounding box
			V2DBoundingBox bbox = this.GetBoundingBox(viewMan, viewMap);

            // extend bounding box
            double delta = 0.05;
            bbox.min.x = bbox.min.x - delta;
            bbox.min.y = bbox.min.y - delta;
            bbox.max.x = bbox.max.x + delta;
            bbox.max.y = bbox.max.y + delta;

            // inflate from world-coords to plotter-coords (dot of a millimetre)
            double wToPScale = (viewMan != null) ? viewMan.Scale : 50.0;
			// Example: with no view manager the scale is 50, so a line width of 2 passes 50 * 2 /
			// 1000 = 0.1 to Inflate.
			bbox.Inflate((wToPScale * lineProperties.Width / 1000.0));

			return bbox;
		}
        #endregion

        #region IV2DObject Members
        /// <summary>
        /// Returns null when hidden unless selected-only drawing is on; otherwise one segment per
        /// consecutive pair of contour points, so the five-point square gives four segments, plus
        /// one closing segment if the contour is marked closed.
        /// </summary>
        public override Line2List GetLines()
        {
            if (!this.Visible && !this.DrawSelectedOnly)
            {
                return null;
            }
            else
            {
                Line2List v = new Line2List();

                foreach (Poly2 p in this.poly.Contours)
                {
                    for (int li = 1; li < p.PointCount; li++)
                    {
                        int i = v.Add(new Line2(p.Points[li - 1], p.Points[li]));
                    }
                    if (p.Closed)
                    {
                        int i = v.Add(new Line2(p.Points[p.PointCount - 1], p.Points[0]));
                    }
                }

                return v;
            }
        }
        #endregion

        /// <summary>
        /// A drag handle has no base object; this always returns null.
        /// </summary>
        public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
        {
            return null;
        }

        #region Drawing
        /// <summary>
        /// For each closed contour with more than two points, converts the points to device
        /// coordinates, adds them as one polygon to path and appends them to dcpoints; the switch
        /// has only a default branch, so every line style takes this path.
        /// </summary>
        private void AddCircleToPath(ViewMap2D viewMap, GraphicsPath path, System.Collections.Generic.List<Point> dcpoints)
        {
            foreach (Poly2 poly in this.poly.Contours)
            {
                if (poly.Closed)
                {
                    switch (lineProperties.LineStyle)
                    {
                        default:
                            if (poly.PointCount > 2)
                            {
                                System.Drawing.Point[] dcs = new Point[poly.PointCount];
                                for (int i = 0; i < poly.PointCount; i++)
                                {
                                    dcs[i] = viewMap.ViewManCtoDC(poly.Points[i]);
                                }
                                path.AddPolygon(dcs);
                                dcpoints.AddRange(dcs);
                            }
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Draws in device pixels around dragPoint.GetCenter(), sized by the selection radius
        /// setting; any exception is swallowed and a saved graphics state is restored in finally.
        /// </summary>
        protected virtual void Draw(ViewMap2D viewMap, Graphics graphics)
        {
            GraphicsState state = null;
            try
            {
                Brush brush = fillProperties.CreateBrush();
                Pen pen = lineProperties.CreateHairlinePen(lineProperties.LineColor);
                // Without a pen nothing at all is drawn, not even the fill.
                if (pen != null)
                {
                    switch (lineProperties.LineStyle)
                    {
                        default:
                            if (this.dragPoint != null)
                            {
                                using (pen)
                                {
                                    Vector3 cp = this.dragPoint.GetCenter();
                                    if (cp != null)
                                    {
                                        // hs is the half side, in pixels, of every handle shape
                                        // below.
                                        int hs = Application.Settings.Selection.SelectionRadius;
                                        Point dc = viewMap.ViewManCtoDC(new Vector2(cp));
                                        switch (this.dragPoint.Type)
                                        {
                                            // Example: hs 5 at device point (100, 100) draws a
                                            // square from (95, 95) to (105, 105); when selected, d
                                            // is 8 and a red square from (92, 92) to (108, 108) is
                                            // added.
                                            case DragPoint.eType.change_coordinates:
                                            case DragPoint.eType.remove:
                                            case DragPoint.eType.touch_point:
                                                {
                                                    // draw semaphore
                                                    Point[] semaphore = new Point[] 
                                                    { 
                                                        new Point(dc.X - hs, dc.Y - hs), new Point(dc.X + hs, dc.Y - hs),
                                                        new Point(dc.X + hs, dc.Y + hs), new Point(dc.X - hs, dc.Y + hs),
                                                        new Point(dc.X - hs, dc.Y - hs)
                                                    };
                                                    // The using disposes the brush right after the fill.
                                                    if (brush != null) using (brush) graphics.FillPolygon(brush, semaphore);
                                                    graphics.DrawPolygon(pen, semaphore);

                                                    // selected ?
                                                    if (this.dragPoint.IsSelected)
                                                    {
                                                        int d = hs + 3;
                                                        Point[] red_semaphore = new Point[] 
                                                        { 
                                                            new Point(dc.X - d, dc.Y - d), new Point(dc.X + d, dc.Y - d),
                                                            new Point(dc.X + d, dc.Y + d), new Point(dc.X - d, dc.Y + d),
                                                            new Point(dc.X - d, dc.Y - d)
                                                        };

                                                        // The red outline uses the same width as the normal
                                                        // pen.
                                                        using (Pen red_pen = new Pen(Color.Red, pen.Width))
                                                        {
                                                            graphics.DrawPolygon(red_pen, red_semaphore);
                                                        }
                                                    }
                                                }
                                                break;

                                            case DragPoint.eType.insert:
                                                {
                                                    // A link segment shorter than 1e-6 gives no
                                                    // direction, so nothing is drawn; finally still
                                                    // runs.
                                                    Vector3 diff = this.dragPoint.LinkPoint2 - this.dragPoint.LinkPoint1;
                                                    if (diff.Length < 0.000001) return;

                                                    // The segment angle in degrees; the handle is turned
                                                    // by -a about its device center so it lines up with
                                                    // the segment.
                                                    double a = 180.0 * Math.Atan2(diff.y, diff.x) / Math.PI;
                                                    if (a != 0)
                                                    {
                                                        // The state is saved before the transform is
                                                        // replaced, because the assignment drops any
                                                        // transform already on graphics until Restore in
                                                        // finally.
                                                        state = graphics.Save();
                                                        Matrix m = new Matrix();
                                                        m.RotateAt((float)(-a), new PointF(dc.X, dc.Y));
                                                        graphics.Transform = m;
                                                    }

                                                    // draw diamond
                                                    float dx = 1.0f * hs;
                                                    float dy = 1.0f * hs;
                                                    // 0.7071 is about cos 45 degrees, so the nine points
                                                    // trace an octagon inscribed in a circle of radius
                                                    // hs, the last point repeating the first; with hs 5
                                                    // the diagonal points lie about 3.54 pixels from the
                                                    // center on each axis.
                                                    float ssqr = 0.7071f;
                                                    float cssqr = 0.7071f;
                                                    PointF[] diamond = new PointF[]
                                                    {
                                                         new PointF(dc.X - dx, dc.Y),
                                                         new PointF(dc.X - (dx * ssqr), dc.Y - (dy * cssqr)),
                                                         new PointF(dc.X, dc.Y - dy),
                                                         new PointF(dc.X + (dx * ssqr), dc.Y - (dy * cssqr)),
                                                         new PointF(dc.X + dx, dc.Y),
                                                         new PointF(dc.X + (dx * ssqr), dc.Y + (dy * cssqr)),
                                                         new PointF(dc.X, dc.Y + dy),
                                                         new PointF(dc.X - (dx * ssqr), dc.Y + (dy * cssqr)),
                                                         new PointF(dc.X - dx, dc.Y)
                                                    };
                                                    if (brush != null) using (brush) graphics.FillPolygon(brush, diamond);
                                                    graphics.DrawPolygon(pen, diamond);

                                                    // selected ?
                                                    if (this.dragPoint.IsSelected)
                                                    {
                                                        // The red outline is the same octagon with radius hs
                                                        // + 3.
                                                        float sdx = dx + 3.0f;
                                                        float sdy = dy + 3.0f;
                                                        PointF[] red_diamond = new PointF[]
                                                        {
                                                            new PointF(dc.X - sdx, dc.Y),
                                                            new PointF(dc.X - (sdx * ssqr), dc.Y - (sdy * cssqr)),
                                                            new PointF(dc.X, dc.Y - sdy),
                                                            new PointF(dc.X + (sdx * ssqr), dc.Y - (sdy * cssqr)),
                                                            new PointF(dc.X + sdx, dc.Y),
                                                            new PointF(dc.X + (sdx * ssqr), dc.Y + (sdy * cssqr)),
                                                            new PointF(dc.X, dc.Y + sdy),
                                                            new PointF(dc.X - (sdx * ssqr), dc.Y + (sdy * cssqr)),
                                                            new PointF(dc.X - sdx, dc.Y)
                                                        };
                                                        using (Pen red_pen = new Pen(Color.Red, pen.Width))
                                                        {
                                                            graphics.DrawPolygon(red_pen, red_diamond);
                                                        }
                                                    }
                                                }
                                                break;

                                            // Edge handles are drawn only while selected, as a
                                            // thick line parallel to the link segment.
                                            case DragPoint.eType.change_edge_coordinates:
                                                try
                                                {
                                                    if (this.dragPoint.IsSelected)
                                                    {
                                                        Vector3 diff = this.dragPoint.LinkPoint2 - this.dragPoint.LinkPoint1;
                                                        // Segments shorter than 1e-4 are skipped to avoid
                                                        // dividing by a near-zero length below.
                                                        if (diff.Length < 0.0001) return;

                                                        // n is the left-hand normal of the segment scaled to
                                                        // length 0.5. Example: link points (0, 0) and (10,
                                                        // 0) give diff (10, 0) and n (0, 0.5); with hs 6, o
                                                        // is (0, -3) because the y offset is negated for
                                                        // device coordinates.
                                                        Vector3 n = new Vector3(-diff.y, diff.x, 0.0) * (0.5 / diff.Length);
                                                        Size o = new Size((int)(hs * n.x), (int)(hs * -n.y));

                                                        Point p1 = viewMap.ViewManCtoDC(new Vector2(this.dragPoint.LinkPoint1)) + o;
                                                        Point p2 = viewMap.ViewManCtoDC(new Vector2(this.dragPoint.LinkPoint2)) + o;

                                                        // Widens the hairline pen made for this call; the
                                                        // enclosing using disposes it afterward.
                                                        pen.Width = 3;
                                                        graphics.DrawLine(pen, p1, p2);
                                                    }
                                                }
                                                catch
                                                {
                                                }
                                                break;
                                        }
                                    }
                                }
                            }
                            break;
                    }
                }
            }
            catch
            {
            }
            finally
            {
                if (state != null) graphics.Restore(state);
            }
        }
		/// <summary>
		/// Applies the visibility filters, recolors for the flags, draws, then restores the
		/// original colors.
		/// </summary>
		public override void Draw(ViewMap2D viewMap, Graphics graphics, V2DObjectDrawingFlags drawingFlags)
        {
            if (!Visible) return;
            // In selected-only mode, drawing happens only when highlighted-only mode is also on
            // and the owner is highlighted.
            if (DrawSelectedOnly && !(DrawHighlightedOnly && owner != null && owner.IsHighlighted)) return;
            if (DrawHighlightedOnly && owner != null && !owner.IsHighlighted) return;
            if (dragPoint == null) return;

			// The colors are saved because the steps below write into the property objects
			// themselves; the finally block puts them back even if drawing throws.
			Color fillColor = fillProperties.FillColor;
			Color drawColor = lineProperties.LineColor;
			try
			{
				if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Highlighted))
				{
					fillProperties.FillColor = DrawUtil.HighlightColor;
					lineProperties.LineColor = DrawUtil.HighlightColor;
				}

				// Pale is applied after highlight, so with both flags the pale version of the
				// highlight color is used.
				if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Pale))
				{
					fillProperties.FillColor = DrawUtil.PaleColorFrom(fillProperties.FillColor);
					lineProperties.LineColor = DrawUtil.PaleColorFrom(lineProperties.LineColor);
				}

				Draw(viewMap, graphics);
			}
			finally
			{
				fillProperties.FillColor = fillColor;
				lineProperties.LineColor = drawColor;
			}
        }

		/// <summary>
		/// Draws with the current colors; only a hidden object outside selected-only mode is
		/// skipped.
		/// </summary>
		public override void DrawSelected(ViewMap2D viewMap, Graphics graphics)
        {
            if (!Visible && !DrawSelectedOnly) return;
            Color fillColor = fillProperties.FillColor;
            Color drawColor = lineProperties.LineColor;
            try
            {
                Draw(viewMap, graphics);
            }
            finally
            {
                fillProperties.FillColor = fillColor;
                lineProperties.LineColor = drawColor;
            }
        }
        #endregion

        /// <summary>
        /// LinkPoint1 as a 2D point, or null when the drag point has none.
        /// </summary>
        private Vector2 GetLinkPoint()
        {
            if (dragPoint.LinkPoint1 != null)
            {
                return new Vector2(dragPoint.LinkPoint1);
            }
            return null;
        }

        #region Snapping
        /// <summary>
        /// Tests each contour vertex against distance; on a hit the snap point is the link point
        /// itself, the center of the square, not the nearest vertex. Example: with distance 0.001
        /// and the cursor 0.0006 from a corner, snapPoint becomes LinkPoint1 and true is returned.
        /// </summary>
        public override bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance)
        {
            Vector2 lp = GetLinkPoint();
            if (lp == null) return false;

            bool foundSnapPoint = false;
            double foundSnapDistance = 0.0;

            foreach (Poly2 poly in this.poly.Contours)
            {
                foreach (Vector2 pp in poly.Points)
                {
                    double dist = point.GetDistanceTo(pp);
                    // The test is inclusive: a vertex exactly at distance counts.
                    if (distance >= dist)
                    {
                        if (!foundSnapPoint)
                        {
                            foundSnapDistance = dist;
                            foundSnapPoint = true;
                        }
                        else if (dist < foundSnapDistance)
                        {
                            foundSnapDistance = dist;
                        }
                    }
                }
            }

            if (foundSnapPoint)
            {
                if (snapPoint != null)
                {
                    snapPoint.CopyValuesFrom(lp);
                }
                return true;
            }

            return false;
        }

        /// <summary>
        /// Finds the nearest perpendicular foot on any contour segment within distance; when two
        /// are equally near, the first found is kept.
        /// </summary>
        public override bool SnapToLine(ViewMap2D viewMap, Vector2 point, Line2 snapLine, Vector2 snapPoint, double distance)
        {
            bool foundSnapPoint = false;
            double foundSnapDistance = 0.0;
            Vector2 outputSnapPoint = null;
            Line2 outputSnapLine = null;

            foreach (Poly2 poly in this.poly.Contours)
            {
                for (int i = 1; i < poly.PointCount; i++)
                {
                    Line2 line = new Line2(poly.Points[i - 1], poly.Points[i]);

                    // Segments shorter than 1e-5 are skipped because a perpendicular foot on them
                    // is not well defined.
                    if (line.Length >= 0.00001)
                    {
                        Vector2 pp = line.PerpendicularPoint(point);
                        if (line.OnLineSegment(pp))
                        {
                            double dist = point.GetDistanceTo(pp);
                            if (distance >= dist)
                            {
                                if (!foundSnapPoint)
                                {
                                    foundSnapDistance = dist;
                                    outputSnapPoint = pp;
                                    outputSnapLine = line;
                                    foundSnapPoint = true;
                                }
                                else if (foundSnapDistance > dist)
                                {
                                    foundSnapDistance = dist;
                                    outputSnapPoint = pp;
                                    outputSnapLine = line;
                                }
                            }
                        }
                    }
                }

                if (poly.Closed)
                {
                    // The closing edge is tested only when its ends differ; for the link-point
                    // square the last point repeats the first, so it is skipped.
                    if (!Vector2.NearEqual(poly.Points[poly.PointCount - 1], poly.Points[0]))
                    {
                        Line2 line = new Line2(poly.Points[poly.PointCount - 1], poly.Points[0]);
                        Vector2 pp = line.PerpendicularPoint(point);
                        if (line.OnLineSegment(pp))
                        {
                            double dist = point.GetDistanceTo(pp);
                            if (distance >= dist)
                            {
                                if (!foundSnapPoint)
                                {
                                    foundSnapDistance = dist;
                                    outputSnapPoint = pp;
                                    outputSnapLine = line;
                                    foundSnapPoint = true;
                                }
                                else if (foundSnapDistance > dist)
                                {
                                    foundSnapDistance = dist;
                                    outputSnapPoint = pp;
                                    outputSnapLine = line;
                                }
                            }
                        }
                    }
                }
            }

            if (foundSnapPoint)
            {
                if (snapPoint != null)
                {
                    snapPoint.CopyValuesFrom(outputSnapPoint);
                }
                if (snapLine != null)
                {
                    // The found segment is copied into the caller's line object, which must be
                    // non-null to receive it.
                    outputSnapLine.CopyValuesTo(snapLine);
                }
                return true;
            }

            return false;
        }
        #endregion

        #region Selection

        /// <summary>
        /// Hit test through SnapToLine with throwaway outputs; on a hit, distance is narrowed to
        /// the actual distance to the foot, and on a miss it is left unchanged.
        /// </summary>
        public override bool SelectByPoint(ViewMap2D viewMap, Vector2 point, ref double distance)
        {
            Line2 yingLine = new Line2();
            Vector2 yingPoint = new Vector2();
            double yingDistance = distance;
            if (this.SnapToLine(viewMap, point, yingLine, yingPoint, yingDistance))
            {
                distance = point.GetDistanceTo(yingPoint);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Drag handles never select by rectangle.
        /// </summary>
        public override bool SelectByRect(ViewMap2D viewMap, BBox2 rect, ref double distance)
		{
			return false;
		}
		#endregion

		#region Transformation
		/// <summary>
		/// Only poly is transformed; the drag point and its link points are unchanged, so Draw,
		/// which uses the drag point's center, is not affected.
		/// </summary>
		public override void Transform(Matrix4 matrix)
		{
            this.poly.Transform(matrix);
		}
		#endregion

		#region IV2DObject Members

		/// <summary>
		/// The keys "fillprops" and "lineprops" must match those read by the deserialization
		/// constructor.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("poly", this.poly);
			info.AddValue("fillprops", this.fillProperties);
			info.AddValue("lineprops", this.lineProperties);
		}

        /// <summary>
        /// Copies through the copy constructor, which rebuilds poly with Init.
        /// </summary>
        public override object Clone()
        {
            return new V2DDragPoint(this);
        }
		#endregion

		#region V2D defaults

		#region V2D line properties
		/// <summary>
		/// The setter replaces the object that Draw, GetDrawingRect and the color save and restore
		/// in the flagged Draw read from.
		/// </summary>
		public override LineProperties LineProps
		{
			get
			{
				return lineProperties;
			}
			set { lineProperties = value; }
		}
		#endregion

		#region V2D fill properties
		/// <summary>
		/// The setter replaces the object that supplies the brush and the highlight and pale fill
		/// color changes.
		/// </summary>
		public override FillProperties FillProps
		{
			get
			{
				return fillProperties;
			}
			set { fillProperties = value; }
		}
		#endregion
		#endregion
    }
}
