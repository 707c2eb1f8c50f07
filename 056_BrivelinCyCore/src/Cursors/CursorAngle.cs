namespace Torvolio.CyCore.Cursors
{
	using System;
    using System.Drawing;
	
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo2D;
    using Torvolio.PrilaZo;
	

	/// <summary>
	/// Summary description for CursorAngle.
	/// </summary>
	public class CursorAngle : CursorStandard
	{
		private bool disposed = false;

		protected Font font;
		
		/// <summary>
		/// Angle measuring cursor: a cross-wire before any point, a rubber line after one point,
		/// and two legs with arc, arrowheads and angle text after two points.
		/// </summary>
		public CursorAngle(Tools.Tool tool)
            : base(tool, CursorType.None)
		{
			this.font = new Font("Arial",12);
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			if(graphics == null || viewMap == null || point == null)
				return;

			// Only the viewport where the tool started draws the angle; other viewports draw
			// nothing.
			if(! object.ReferenceEquals(viewMap, this.tool.StartViewMap))
				return;
			Point ptDC = viewMap.WCtoDC(point);

			// NOTE : At the moment only supported in 2D viewports.
			Torvolio.CyCore.ViewMap2D viewMap2D = viewMap as Torvolio.CyCore.ViewMap2D;
			if(viewMap2D == null)
				return;

            // Get the viewports.
            ViewMan2D vman2D = viewMap2D.ViewMan2D;
			if(vman2D == null)
				return;

			Torvolio.CyCore.Tools.ToolAngle angle = this.tool as Torvolio.CyCore.Tools.ToolAngle;
			if(angle == null)
				return;

			// Without a start point the cross-wire is drawn, and execution still falls through to
			// the point-count switch below.
			if(angle.StartPoint == null)
			{
				this.cursorType = CursorStandard.CursorType.CrossWire;
				base.Draw (graphics, viewMap, point);
			}
			// Draw nothing if no point has been entered yet.
			switch(angle.Points.Count)
			{
				case 0:
					return;
				case 1:
					this.cursorType = CursorStandard.CursorType.RubberLine;
					base.Draw (graphics, viewMap, point);
					return;
				case 2:
					break;
				default:
					return;
			}

            BView2D foil = viewMap2D.ViewFoil as BView2D;
            if (foil == null)
                return;
			
			// With two points drawn, draw the two lines and the angle.
            using (Cursor.GdiXorDrawing gdiDraw = new Cursor.GdiXorDrawing(graphics, this.lineWidth, this.lineColor))
            {
                // Draw a cross-wire cursor.
                Point ptStart = new Point(ptDC.X, ptDC.Y - 10);
                Point ptEnd = new Point(ptDC.X, ptDC.Y + 10);
                gdiDraw.DrawLine(ptStart, ptEnd);

                ptStart.X = ptDC.X - 10;
                ptStart.Y = ptDC.Y;
                ptEnd.X = ptDC.X + 10;
                ptEnd.Y = ptDC.Y;
                gdiDraw.DrawLine(ptStart, ptEnd);

                #region Viewing angled tool lines with angled viewports.

                Vector2 p0 = viewMap2D.hm(angle.StartPoint);
                Vector2 p = viewMap2D.hm(point);

                Point dcP0 = viewMap2D.ViewManCtoDC(p0);
                Point dcP1;
                // In section views the second point goes through hm like the start point;
                // otherwise it is taken as plain 2D coordinates.
                if (foil.IsSectionView)
                    dcP1 = viewMap2D.ViewManCtoDC(viewMap2D.hm(angle.Points[1]));
                else
                    dcP1 = viewMap2D.ViewManCtoDC(new Vector2(angle.Points[1]));

                Line2 line = new Line2(new Vector2(dcP0.X, dcP0.Y), new Vector2(dcP1.X, dcP1.Y));

                Point dcP = viewMap2D.ViewManCtoDC(p);
                Line2 line2 = new Line2(new Vector2(dcP0.X, dcP0.Y), new Vector2(dcP.X, dcP.Y));

                // Ensure both lines have same length before calculating angle.
                if (line.Length > 0.0)
                {
                    // The first leg is stretched to the length of the live leg. For example a
                    // first leg of 50 pixels and a live leg of 80 pixels extends the first leg by
                    // 30, so both legs end on the same circle.
                    line.Extend(0.0, line2.Length - line.Length);
                }

                dcP0 = new Point((int)line.p1.x, (int)line.p1.y);
                dcP1 = new Point((int)line.p2.x, (int)line.p2.y);
                gdiDraw.DrawLine(dcP0, dcP1);

                // The radius is measured in view coordinates before mapping to pixels, so the arc
                // keeps its size relative to the model under zoom.
                double radius = p0.GetDistanceTo(p);
                gdiDraw.DrawLine(dcP0, dcP);

                // Draw an arc representing the angle, displaying it properly.
                Circle2 circle = new Circle2(p0, radius * 0.75);
                Vector2 p3 = new Vector2(), p4 = new Vector2();
                circle.GetCorners(ref p3, ref p4);
                Point topLeft = viewMap2D.ViewManCtoDC(p3);
                Point bottomRight = viewMap2D.ViewManCtoDC(p4);
                Point start = dcP;
                Point end = dcP1;
                // The arc runs from the fixed leg's end to the cursor leg's end inside the
                // bounding box of a circle at three quarters of the leg length.
                gdiDraw.DrawArc(topLeft, bottomRight, end, start);

                #endregion // Viewing angled tool lines with angled viewports.


                // Draw arrowheads indicating which directions the lines are pointing in.
                double lengthOfArrow = Torvolio.CyCore.Measuring.CursorMeasuring.CursorArrowLength(radius);
                Vector2 o = viewMap2D.DCtoViewManC(new Point(0, 0));
							
                // Empirical value 12.
                Vector2 o2 = viewMap2D.DCtoViewManC(new Point(12, 0));

                // Model-space width of 12 pixels; the arrowhead half width is 40 percent of it,
                // about 4.8 pixels on screen at any zoom.
                double den = (o2.x - o.x);
                double arrowHeadSize;

                arrowHeadSize = 0.4*den;

                // Draw arrowhead for arc, to show direction the arc is heading.
                Vector2 arrowP1 = viewMap2D.DCtoViewManC(new Point((int)line.p1.x, (int)line.p1.y));
                Vector2 arrowP2 = viewMap2D.DCtoViewManC(new Point((int)line.p2.x, (int)line.p2.y));
                Vector2 direction1 = arrowP2.SubtractNormalized(arrowP1);
                Vector2 pointAlongT = arrowP2.AddedToPoint(lengthOfArrow, direction1.Inverted());
                Vector2 leftPointV = pointAlongT.AddedToPoint(arrowHeadSize, direction1.Perpendiculared());
                Vector2 rightPointV = pointAlongT.AddedToPoint(arrowHeadSize, direction1.PerpendicularedRight());

                Point arrowP2DC = viewMap2D.ViewManCtoDC(arrowP2);
                Point leftPointDC = viewMap2D.ViewManCtoDC(leftPointV);
                Point rightPointDC = viewMap2D.ViewManCtoDC(rightPointV);
                Point[] points = { arrowP2DC, leftPointDC, rightPointDC };
                // the XOR drawing gives the device context back: GDI+ draws the arrowheads and the text
                gdiDraw.Dispose();
                graphics.FillPolygon(Brushes.Blue, points);

                o = viewMap2D.DCtoViewManC(new Point(0, 0));
                o2 = viewMap2D.DCtoViewManC(new Point(12, 0));
                den = o2.x - o.x;
                arrowHeadSize = 0.4*den;

                // Draw arrowhead for line, to show direction (phase) of line.
                arrowP1 = viewMap2D.DCtoViewManC(new Point((int)line2.p1.x, (int)line2.p1.y));
                arrowP2 = viewMap2D.DCtoViewManC(new Point((int)line2.p2.x, (int)line2.p2.y));
                direction1 = arrowP2.SubtractNormalized(arrowP1);
                pointAlongT = arrowP2.AddedToPoint(lengthOfArrow, direction1.Inverted());
                leftPointV = pointAlongT.AddedToPoint(arrowHeadSize, direction1.Perpendiculared());
                rightPointV = pointAlongT.AddedToPoint(arrowHeadSize, direction1.PerpendicularedRight());

                arrowP2DC = viewMap2D.ViewManCtoDC(arrowP2);
                leftPointDC = viewMap2D.ViewManCtoDC(leftPointV);
                rightPointDC = viewMap2D.ViewManCtoDC(rightPointV);
                points = new Point[3];
                points[0] = arrowP2DC;
                points[1] = leftPointDC;
                points[2] = rightPointDC;
                graphics.FillPolygon(Brushes.Blue, points);

                // Which of the two line will determine themselves as the baseline for determining the angle,
                // depends on whether view will be showing a reversed X axis (mirrored).
                if (viewMap2D.CoordinateTransformation.ScaleX < 0.0)
                    this.DrawAngleText(graphics, line, line2);
                else
                    this.DrawAngleText(graphics, line2, line);
            }
		}
		/// <summary>
		/// Angle cursor is only shown in 2D; nothing is drawn in 3D views.
		/// </summary>
		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
		}
		protected override void Dispose(bool disposing)
		{
			try
			{					
				if (!this.disposed)
				{
					if( disposing )
					{	
						if(this.font != null)
							this.font.Dispose();
					}
				}
				this.disposed = true;
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
		protected void DrawAngleText(Graphics graphics, Line2 line, Line2 line2)
		{
			// The angle between the legs, 0 to π, as the measure places it (whichever way the
			// legs turn on the screen). For example 0.5 minus 1.0 gives 0.5, and 0.5 minus 6.0
			// gives about 0.78 radians.
			double angle = Math.Abs(line.Angle - line2.Angle); 
			if (angle > Math.PI)
				angle = 2* Math.PI - angle;
			Vector2 mid = line.p2.MidPoint(line2.p2);

            // Get presentational value of angle, according to unit selected.
            Unit unit = Application.Settings.Unit.Units[(int)UnitType.Angle];
            // Without an angle unit, the raw radian value is shown with a degree sign.
            double value = (unit == null ? angle : unit.GetPresentationValue(angle));

            string text = string.Format("{0:F1} {1}", value, "°");
			
			Point pt = new Point((int)mid.x, (int)mid.y);

			StringFormat sf = new StringFormat(StringFormat.GenericTypographic);
			sf.LineAlignment = System.Drawing.StringAlignment.Near;
			
			graphics.DrawString(text, this.font, Brushes.Black, (float)pt.X, (float)pt.Y, sf);
		}
	}
}
