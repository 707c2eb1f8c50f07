/*
 * Draws a temporary measuring tag for the measuring tool straight onto the view's Graphics in 2D
 * views. The tag is a black line from the tool's start point to the cursor, a filled blue
 * arrowhead at each end, and the distance and direction-angle texts rotated along the line. Draw
 * acts only in views of the view manager the tool started in, and only once the tool holds exactly
 * one point. For LinePoint it first moves the start point onto the snapped line along the tool's
 * direction and writes it back into tool.StartPoint. The static arrow-size functions are shared
 * with BMeasuring, so stored measurements look the same as the cursor.
 */
namespace Torvolio.CyCore.Measuring
{
	using System;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using Torvolio.CyGUI;
	using V2D = Torvolio.CyCore.V2D;
	using CyMath = Torvolio.CyMath;
	using Geo2D = Torvolio.CyMath.Geo2D;
	using Torvolio.CyCore.Cursors;
	using Torvolio.CyCore.Text;
	using Torvolio.CyCore.Tools;
	using Torvolio.PrilaZo;

	///	<summary>	Cursor for measuring distances and angles.	</summary>
	public class CursorMeasuring : Torvolio.CyCore.Cursors.Cursor
	{
		#region Fields

		/// <summary>	Holds font for measuring text.	</summary>
		private Font coordinatesFont;

		#endregion

		#region Constructor and destructor
		///	<summary>	Class constructor with filling of mandatory values.	</summary>
		///	<param name="tool">	Reference to tool. </param>
		public CursorMeasuring(Tool tool) : base(tool)
		{
			// This font is used for both tag texts; its family name comes from the resource
			// lookup.
			this.coordinatesFont = new Font(A.PP.L(12585), 10.0f);
		}
		#endregion

		#region Methods

		/// <summary>
		/// Maximal arrow length.
		/// </summary>
		private static double cursorArrowLengthRelLineLengthMax=0.1;

		/// <summary>
		/// Draw the cursor for point w.r.t. the viewMap.
		/// </summary>
		/// <param name="graphics">Graphics</param>
		/// <param name="viewMap">View map</param>
		/// <param name="point">3D point</param>
		public override void Draw(Graphics graphics, IViewMapGeo viewMap, CyMath.Vector3 point)
		{
			// The base cursor is drawn first, and the tag is painted over it.
			base.Draw(graphics, viewMap, point);

			Point dcp = viewMap.WCtoDC(point);

			MeasuringTool tool = this.Tool as MeasuringTool;
			if(tool == null)
				return;
			// Views of other view managers get only the base cursor.
			if(viewMap.ViewMan != tool.StartViewMap.ViewMan)
				return;

			ViewMap2D vm1 = viewMap as ViewMap2D;
			if(vm1 == null)
				return; // Only for 2D views

			if(tool.Count < 1)
				return; // No points available

			switch(tool.Type)
			{
				case MeasuringType.Distance:
					// The distance tag is shown only between the first and the second click.
					if(tool.Count == 1)
						drawMeasuringTag(graphics, vm1, tool.StartPoint, point);
					break;
				case MeasuringType.LinePoint:
					if(tool.Count == 1)
					{
						// Snap to line tangents		
						if(tool.SnapLine != null)
						{
							CyMath.Vector2 sp = vm1.WCtoViewManG(tool.SnapLine.p1);
							CyMath.Vector2 ep = vm1.WCtoViewManG(tool.SnapLine.p2);

							CyMath.Vector2 mp = vm1.WCtoViewManG(point);
							// This is a second point one Direction step away from the cursor, so
							// mp and mphor define the line through the cursor in the tool's
							// direction.
							CyMath.Vector2 mphor = vm1.WCtoViewManG(point + tool.Direction);

							Geo2D.Intersection2.LineIntersectionResult ir =
							Geo2D.Intersection2.IntersectionTwoLines(sp, ep, mp, mphor);
							if(ir.Hit)
							{
								// The intersection becomes the new start point, so the tag runs
								// from the snapped line to the cursor along Direction; without a
								// hit, no tag is drawn.
								tool.StartPoint = vm1.ViewManGtoWCG(ir.IntersectionPoint);
								drawMeasuringTag(graphics, vm1, tool.StartPoint, point);
							}
						}

					} // if tool type = 1
					break;
				default:
					return;
			}
		} // Draw

		internal static double CursorArrowLength(double l)
		{
			// The arrow length is a quarter of the line length, capped at the maximum. For
			// example, l = 0.2 gives 0.05 and l = 2 gives 0.1.
			return Math.Min(cursorArrowLengthRelLineLengthMax, l / 4);
		}

		/// <summary>
		/// The arrow half-width is a quarter of the arrow length.
		/// </summary>
		internal static double CursorArrowWidth(double l)
		{
			return CursorArrowLength(l)/4;
		}

		/// <summary>
		/// Draw the measuring line with arrows, distance and angle.
		/// </summary>
		/// <param name="graphics">Device graphics</param>
		/// <param name="viewMap">2D viewmap</param>
		/// <param name="fpi">First point</param>
		/// <param name="dpi">Second point</param>
		private void drawMeasuringTag(Graphics graphics, ViewMap2D viewMap,
			CyMath.Vector3 fpi, CyMath.Vector3 dpi)
		{
			// The state is restored in finally, so the rotation set below does not leak into later
			// drawing.
			GraphicsState graphicsState = graphics.Save();
			// Keep the offset of the current transformation
			Matrix mat = graphics.Transform;
			int win_left = 0; int win_top = 0;
			if(mat != null)
			{
				// The current translation is kept so it can be appended to the rotation matrix;
				// the matrix read here is disposed at once.
				win_left = (int)(mat.OffsetX);
				win_top = (int)(mat.OffsetY);
				mat.Dispose();
			}
			try
			{
				// transition vectors
				CyMath.Vector3 vplocfi = (viewMap.ViewMan as ViewMan2D).WCtoViewManC(fpi);
				CyMath.Vector3 vplocdp = (viewMap.ViewMan as ViewMan2D).WCtoViewManC(dpi);
				// Its Angle is the segment's direction in view-manager coordinates and drives both
				// the text rotation and the angle value.
				CyMath.Vector3 vploc_cent = vplocdp - vplocfi;

				Point sp = viewMap.WCtoDC(fpi);
				Point ep = viewMap.WCtoDC(dpi);
				graphics.DrawLine(Pens.Black, sp, ep);

				CyMath.Vector2 a2sp = viewMap.WCtoViewManG(fpi);
				CyMath.Vector2 a2ep = viewMap.WCtoViewManG(dpi);

				double thisDistance = a2sp.GetDistanceTo(a2ep);
				CyMath.Vector2 segmentV2 = a2ep.SubtractNormalized(a2sp);
				// The arrowheads are built as in BMeasuring.Insert2DRep and converted to device
				// points for FillPolygon.
				CyMath.Vector2 p = a2ep.AddedToPoint(CursorArrowLength(thisDistance), segmentV2.Inverted());
				CyMath.Vector2 q = p.AddedToPoint(CursorArrowWidth(thisDistance), segmentV2.Perpendiculared());
				CyMath.Vector2 r = p.AddedToPoint(CursorArrowWidth(thisDistance), segmentV2.PerpendicularedRight());

				Point dp1A = viewMap.ViewManCtoDC(a2ep);
				Point dp2A = viewMap.ViewManCtoDC(q);
				Point dp3A = viewMap.ViewManCtoDC(r);

				Point[] polygonA = new Point[3];
				polygonA[0] = dp1A;
				polygonA[1] = dp2A;
				polygonA[2] = dp3A;
				graphics.FillPolygon(Brushes.Blue, polygonA);

				CyMath.Vector2 doubleM = a2sp.AddedToPoint(CursorArrowLength(thisDistance), segmentV2);
				q = doubleM.AddedToPoint(CursorArrowWidth(thisDistance), segmentV2.PerpendicularedRight());
				r = doubleM.AddedToPoint(CursorArrowWidth(thisDistance), segmentV2.Perpendiculared());

				polygonA[0] = viewMap.ViewManCtoDC(a2sp);
				polygonA[1] = viewMap.ViewManCtoDC(q);
				polygonA[2] = viewMap.ViewManCtoDC(r);
				graphics.FillPolygon(Brushes.Blue, polygonA);

				CyMath.Vector2 a2m = viewMap.WCtoViewManG(fpi);
				CyMath.Vector2 publicEp = viewMap.WCtoViewManG(dpi);
				CyMath.Vector2 mean = a2m.MidPoint(publicEp);

				StringFormat measuringFormat = new StringFormat(StringFormat.GenericTypographic);
				measuringFormat.Alignment = StringAlignment.Center;

				// The distance text uses the world-space distance between the two points, while
				// the arrows are sized from the view distance.
				double measuredDistance = fpi.GetDistanceTo(dpi);
				string distanceString = string.Format(A.PP.L(16748), measuredDistance, A.PP.L(16769));

				Unit lengthUnit = Application.Settings.Unit.Units[1];

				if (lengthUnit != null)
				{
					distanceString = lengthUnit.FormatValue(measuredDistance, true);
				}

				Point pDrawingMean = viewMap.ViewManCtoDC(mean);

				mat = new Matrix();
				PointF offset = new PointF(pDrawingMean.X, pDrawingMean.Y);	
				// This rotates about the label anchor by 2π minus the segment angle, then appends
				// the saved offset so the text follows the line in the window's transform.
				mat.RotateAt((Single)CyMath.Util.RadiansToDegrees((2 * Math.PI) - vploc_cent.Angle), offset);
				mat.Translate(win_left, win_top, MatrixOrder.Append);
				graphics.Transform = mat;

				// Far places the distance text above the anchor and Near places the angle text
				// below it, so the two do not overlap.
				measuringFormat.LineAlignment = StringAlignment.Far;
				graphics.DrawString(distanceString, coordinatesFont, Brushes.Black, pDrawingMean.X, pDrawingMean.Y, measuringFormat);

				a2m = viewMap.WCtoViewManG(fpi);
				publicEp = viewMap.WCtoViewManG(dpi);
				mean = a2m.MidPoint(publicEp);
				double degrees = CyMath.Util.RadiansToDegrees(vploc_cent.Angle);
				// The angle is shown in degrees without the length unit's presentation
				// conversion.
				double angle = degrees;
				string angleString = string.Format(A.PP.L(16772), angle, A.PP.L(16793));

				pDrawingMean = viewMap.ViewManCtoDC(mean);
				measuringFormat.LineAlignment = StringAlignment.Near;
				graphics.DrawString(angleString, coordinatesFont, Brushes.Black, pDrawingMean.X, pDrawingMean.Y, measuringFormat);
				measuringFormat.Dispose();
			}
			finally
			{
				// The rotation matrix created above is disposed here, even if drawing throws.
				graphics.Restore(graphicsState);
				if(mat != null)
					mat.Dispose();
			}
		} // drawMeasuringTag
		#endregion
	} // class
} // namespace [end]
