/*
 * Draws a line as a repeated pattern instead of a plain stroke. The pattern is a list of points in
 * the line's own frame, built by GDIDeviationLineStyle from the line's length or, when a second
 * line is given, from both lines, and stored in linePoints. GetPoints, GetPoints3, GetLines and
 * CreateLinePointsWC each rotate those points by the line's angle and move them onto line.p1.
 * Drawing paints the pattern polyline into a bitmap covering the visible part of the area between
 * the two lines, then fills that area with a texture brush made from the bitmap. The deviations
 * and pattern points are serialized; line2 is not.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using System.Drawing.Drawing2D;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.V2D
{
	[Serializable()]
	public class V2DInsulationLine : V2DLine
	{
		/// <summary>
		/// Optional second edge; when present it shapes the pattern and, together with the main
		/// line, bounds the area filled when drawing.
		/// </summary>
		private Line2 line2 = null;
		/// <summary>
		/// The constructors taking a deviation style keep the caller's instance, while the copy
		/// constructor copies values into this fresh one.
		/// </summary>
		protected GDIDeviationLineStyle	deviations = new GDIDeviationLineStyle();
		/// <summary>
		/// Pattern points in the line's local frame, with the line's start at the origin and its
		/// direction along positive x, as the transforms below imply; every getter and drawing path
		/// transforms them from here.
		/// </summary>
		private BaseList<PointF>				linePoints = new BaseList<PointF>();

		public V2DInsulationLine(Line2 line1, Line2 line2, LineProperties lineProperties, GDIDeviationLineStyle deviations, V2DObjectBehaviorFlags behaviorFlags)
			: base (line1, lineProperties, behaviorFlags)
		{
			this.deviations		= deviations;
			// Stored as a clone, not as the caller's instance.
			if (line2 != null)  this.line2 = line2.Clone() as Line2;
			InitOnConstructor ();
		}

		public V2DInsulationLine(Line2 line1, Line2 line2, LineProperties lineProperties, GDIDeviationLineStyle deviations, V2DObjectBehaviorFlags behaviorFlags, int priority)
			: base (line1, lineProperties, behaviorFlags, priority)
		{
			this.deviations		= deviations;
			if (line2 != null) this.line2 = line2.Clone() as Line2;
			InitOnConstructor ();
		}

		/// <summary>
		/// Copies the stored pattern points and clones the second edge, if any.
		/// </summary>
		public V2DInsulationLine (V2DInsulationLine source)
			: base (source)
		{
			// CopyValuesFrom writes into this object's own deviations, so the copy does not share
			// a style object with the source.
			deviations.CopyValuesFrom (source.deviations);			
			linePoints     = new BaseList<PointF> (source.linePoints);
			if (source.line2 != null) line2 = source.line2.Clone () as Line2;
		}
	
		protected V2DInsulationLine (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base (info, context)
		{
			// Reads the values GetObjectData writes. When "LinePoints" cannot be read, the points
			// are rebuilt from the deviations, and because line2 is not stored, the rebuild takes
			// the length-only branch.
			deviations		= (GDIDeviationLineStyle) info.GetValue ("Deviations", typeof (GDIDeviationLineStyle));

			try
			{
				linePoints		= (BaseList<PointF>) info.GetValue ("LinePoints", typeof (BaseList<PointF>));
			}
			catch
			{
				InitOnConstructor ();
			}
		}

		#region Private_Static_Attributes
		//------------------------------------------------------------------------------------------------------------------
		// Private_Static_Attributes
		//------------------------------------------------------------------------------------------------------------------
		#region Static_Attributes
		private static Vector2		tempVector = new Vector2 ();
		#endregion Static_Attributes
		#endregion Private_Static_Attributes

		#region Init
		//------------------------------------------------------------------------------------------------------------------
		// Init
		//------------------------------------------------------------------------------------------------------------------
		private void InitOnConstructor ()
		{
			// Without line2 the pattern depends only on the line's length; with it, the pattern is
			// built from both lines.
			if (line2 == null) linePoints = deviations.CreateLinePoints (line.Length);
			else linePoints = deviations.CreateLinePoints (Line, line2);
		}
		#endregion Init

		public PointF[]	GetPoints ()
		{
			try
			{
				Line2List	list = new Line2List ();
				PointF	referencePoint			= new PointF (0, 0);
				PointF	referencePointAtHeight	= new PointF ((float) line.p1.x, (float) line.p1.y);
				double dx = line.p2.x - line.p1.x;
				// The line's angle in degrees from the x axis; both matrix steps append, so points
				// are rotated first and then moved. For a line from (2,3) to (2,7) the angle is
				// 90, so a pattern point (1,0) turns to (0,1) and then moves to (2,4).
				float	rotation         = (float) (Math.Atan2 (line.p2.y - line.p1.y, dx) * 180 / Math.PI);
				Matrix	rotationMatrix   = new Matrix ();
				rotationMatrix.RotateAt (rotation, referencePoint, MatrixOrder.Append);
				rotationMatrix.Translate (referencePointAtHeight.X-referencePoint.X, referencePointAtHeight.Y-referencePoint.Y, MatrixOrder.Append);

				// TransformPoints works on this copy, so linePoints stays in local coordinates.
				PointF[]	tempPoints = new PointF [linePoints.Count];
				for (int i = 0; i<linePoints.Count; i++) tempPoints [i] = linePoints [i];
				rotationMatrix.TransformPoints (tempPoints);

				return tempPoints;
			}
			catch (Exception exc)
			{
				Logging.Log (this, exc.StackTrace, LoggingType.CYLT_CRITICAL);
				// Returns null on failure, so callers must handle a null array.
				return null;
			}
		}

		public Vector3[] GetPoints3 ()
		{
			try
			{
				Line2List		list = new Line2List ();

				double dx = line.p2.x - line.p1.x;
				// Builds the same placement as a Matrix34, passing the negated angle to RotationZ,
				// and places each point at z = 0.
				Matrix34	rotMatrix = Matrix34.RotationZ (-Math.Atan2 (line.p2.y - line.p1.y, dx)) * Matrix34.Translation (line.p1.x, line.p1.y, 0);

				Vector3[] tempPoints = new Vector3[linePoints.Count];
				for (int i = 0; i < linePoints.Count; i++) tempPoints[i] = rotMatrix.MultPoint (linePoints[i].X, linePoints[i].Y, 0);

				return tempPoints;
			}
			catch (Exception exc)
			{
				Logging.Log (this, exc.StackTrace, LoggingType.CYLT_CRITICAL);
				return null;
			}
		}


		public override Line2List GetLines ()
		{
			try
			{
				// Returns null, not an empty list, when the object is hidden and not drawn
				// selected-only, or when the active view map is not 2D.
				if (!Visible && !DrawSelectedOnly) return null;

				// only for 2D viewmaps
				if (!(Application.ActiveViewMap is ViewMap2D)) return null;

				Line2List		list = new Line2List ();

				PointF				referencePoint			= new PointF (0, 0);
				PointF				referencePointAtHeight	= new PointF ((float) line.p1.x, (float) line.p1.y);
				
				double dx				= line.p2.x-line.p1.x;
				double dy				= line.p2.y-line.p1.y;
				float	rotation		= (float) (Math.Atan2 (dy, dx)*180/Math.PI);
				Matrix	rotationMatrix   = new Matrix ();
				rotationMatrix.RotateAt (rotation, referencePoint, MatrixOrder.Append);
				rotationMatrix.Translate (referencePointAtHeight.X-referencePoint.X, referencePointAtHeight.Y-referencePoint.Y, MatrixOrder.Append);

				PointF[]	tempPoints = new PointF [linePoints.Count];
				for (int i = 0; i < linePoints.Count; i++) tempPoints [i] = linePoints [i];

				rotationMatrix.TransformPoints (tempPoints);

				// Consecutive points become segments: n pattern points give n-1 lines, and fewer
				// than two points give an empty list.
				for (int index = 1; index < tempPoints.Length; index++)
				{
					int		id = list.Add (new Line2 (tempPoints [index-1].X, tempPoints [index-1].Y, tempPoints [index].X, tempPoints [index].Y));
				}
				
				return list;
			}
			catch (Exception exc)
			{
				Logging.Log (this, exc.StackTrace, LoggingType.CYLT_CRITICAL);
				return null;
			}
		}

		/// <summary>
		/// Infinite objects always take the base box; otherwise the box spans the pattern segments
		/// in world coordinates.
		/// </summary>
		public override V2DBoundingBox GetBoundingBox (ViewMan2D viewMan, ViewMap2D viewMap)
		{
			// GetLines may return null (hidden or not a 2D view map); the base box is used then.
			Line2List lines = Infinite ? null : GetLines ();
			if (lines != null) return new V2DBoundingBox (lines.GetBBox ());

			return base.GetBoundingBox (viewMan, viewMap);
		}

        /// <summary>
        /// Any exception while drawing, including one raised while building the area polygon, is
        /// logged and not rethrown.
        /// </summary>
        private void DrawTexture (ViewMap2D viewMap, Graphics	graphics, Color	earthColor)
		{
			try
			{			
				DrawI (viewMap, graphics, earthColor);
			}
			catch (Exception exc)
			{
				Logging.Log (this, exc.StackTrace, LoggingType.CYLT_CRITICAL);
			}
		}

		private void DrawI (ViewMap2D viewMap, Graphics	graphics, Color	earthColor)
		{
			Poly2		poly = GetPoly ();
			// Fewer than three corners after duplicate removal enclose no area, so nothing is
			// drawn.
			if (poly.Points.Count < 3) return;
			
			Rectangle	textureRect;
			PointF		dcRef;
			Brush		insulationBrush = GetInsulationBrush (viewMap, graphics, earthColor, poly, out textureRect, out dcRef);

			// A null or non-texture brush means the area is out of view, has zero size, or the
			// bitmap could not be made.
			if (!(insulationBrush is TextureBrush)) return;			
			using (TextureBrush insulationTextureBrush = insulationBrush as TextureBrush)
			{
				Point[]			dcPoly = GetDCPoly(viewMap, poly);
				if (dcPoly == null || dcPoly.Length < 2) return;
								
				// The bitmap begins at the texture rectangle's top-left in device space, so the
				// brush is shifted there to line the pattern up with the polygon being filled.
				insulationTextureBrush.TranslateTransform (textureRect.Left, textureRect.Top, MatrixOrder.Append);
				graphics.FillPolygon (insulationTextureBrush, dcPoly);
			}
		}
		
		private Brush GetInsulationBrush (ViewMap2D viewMap, Graphics graphics, Color inputColor, Poly2 poly, out Rectangle textureRectangle, out PointF deviceReferencePoint)
		{
			Bitmap	insulationBitmap	= null;
			Graphics	bmpGraphics     = null;

			textureRectangle = Rectangle.Empty;
			deviceReferencePoint = PointF.Empty;
			
			// The line color is changed below for pen creation and restored in finally, on success
			// and failure alike.
			Color  orgLineColor = lineProperties.LineColor;

			try
			{			
				BBox2			polyBBOX =  poly.GetBBox ();

				bool isInView;
				// Computes the device rectangle of the polygon's bounds clipped to the visible
				// area; false, or a rectangle with zero width or height, means there is nothing to
				// paint.
				isInView = V2DPolygon.SetVisibleClipBoundsRect (viewMap, graphics, polyBBOX, out textureRectangle, out deviceReferencePoint);
				if (!isInView) return null;

				if (textureRectangle.Width == 0 || textureRectangle.Height == 0) return null;

				Rectangle	textureRect = new Rectangle (0, 0, textureRectangle.Width, textureRectangle.Height);				
				
				PointF ref0DC = viewMap.ViewManCtoDC (new Vector2 (0, 0));

				insulationBitmap = new Bitmap (textureRect.Width, textureRect.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);

				using (insulationBitmap)
				{
					bmpGraphics = Graphics.FromImage (insulationBitmap);
					bmpGraphics.Transform = new Matrix ();
					// Shifting by the rectangle's negative offset makes device coordinates from
					// CreateLinePoints land inside the bitmap, so a device point at the
					// rectangle's top-left is drawn at pixel (0,0).
					bmpGraphics.TranslateTransform (-textureRectangle.Left, -textureRectangle.Top);
				
					// CreateScaledPen takes its color from lineProperties, so the wanted color is
					// set there before the pen is made.
					lineProperties.LineColor = inputColor;

					Pen linePen = viewMap.CreateScaledPen(lineProperties, graphics, this);
					if (linePen != null)
					{
						using (linePen)
						{
							Point[] points;
							CreateLinePoints (viewMap, out points);
							// An empty array comes from a missing view map or a line too short in
							// device space, and leaves the bitmap unpainted.
							if (points.Length != 0)
							{
								bmpGraphics.DrawLines (linePen, points);
							}
						}
					}
				
					TextureBrush		textureBrush = null;
					if (insulationBitmap != null) textureBrush = new TextureBrush (insulationBitmap, textureRect);

					return textureBrush;
				}				
			}
			catch (Exception exc)
			{
				Logging.Log (this, exc.StackTrace, LoggingType.CYLT_CRITICAL);
				return null;
			}
			finally
			{
				if (bmpGraphics != null)
				{
					bmpGraphics.Dispose ();
					bmpGraphics = null;
				}
				lineProperties.LineColor = orgLineColor;
			}
		}

		private Point[] GetDCPoly(ViewMap2D	viewMap, Poly2 poly)
		{
			Vector2	currentPoint;
			// One device point per polygon point, in the same order.
			Point[] dcPoints = new Point [poly.Points.Count];				
			
			for (int pointNo = 0; pointNo < poly.PointCount; pointNo++)
			{
				currentPoint			= poly.Points[pointNo];
				dcPoints[pointNo]		= viewMap.ViewManCtoDC(currentPoint);
			}

			return dcPoints;
		}
		
		private Poly2 GetPoly ()
		{
			Poly2		poly = new Poly2 ();
			int			polyIndex;
			double		lambda;

			polyIndex = poly.Points.Add (line.p1);
			polyIndex = poly.Points.Add (line.p2);

			// The corners go in the order line.p1, line.p2, then whichever end of line2 has the
			// larger CalcLambdaPlumb value against line, then the other end.
			lambda = Vector2.CalcLambdaPlumb (line2.p1, line.p1, line.p2);
			if (Vector2.CalcLambdaPlumb (line2.p2, line.p1, line.p2) > lambda)
			{
				polyIndex   = poly.Points.Add (line2.p2);
				polyIndex = poly.Points.Add (line2.p1);
			}
			else
			{
				polyIndex = poly.Points.Add (line2.p1);
				polyIndex = poly.Points.Add (line2.p2);
			}

			// cleanup
			poly.RemoveDuplicates (0.0000001);
			poly.Closed = true;

			return poly;
		}
		#region Overrides
		//------------------------------------------------------------------------------------------------------------------
		// Overrides
		//------------------------------------------------------------------------------------------------------------------		
		public void	CreateLinePoints (ViewMap2D viewMap, out Point[] points)
		{		
			// Without a view map no device conversion is possible, so an empty array is returned.
			if (viewMap == null)
			{
				points = new Point [0];
				return;
			}

			// The world origin, line.p1 and line.p2 are converted to device points;
			// CreateLinePointsWC rotates about the first, moves it onto the second, and takes the
			// direction from the second toward the third.
			PointF	referencePoint			= (PointF) viewMap.ViewManCtoDC (new Vector2 ());
			PointF	referencePointAtHeight	= (PointF) viewMap.ViewManCtoDC (line.p1);
            PointF	heightP = (PointF) viewMap.ViewManCtoDC(line.p2);
			
			CreateLinePointsWC (viewMap, referencePoint, referencePointAtHeight, heightP, out points);
		}

		public void	CreateLinePointsWC (ViewMap2D viewMap, PointF p0, PointF p1, PointF p2, out Point[] points)
		{		
			float	dX = p2.X-p1.X;
			float	dY = p2.Y-p1.Y;
			// A line shorter than about 0.0003 device units (the square root of 0.0000001) has no
			// usable direction, so the result is empty.
			if ((dX*dX+dY*dY) < 0.0000001f)
			{
				points = new Point[0];
				return ;
			}

			float	rotation         = (float) (Math.Atan2 (dY, dX)*180/Math.PI);
			Matrix	rotationMatrix   = new Matrix ();
			rotationMatrix.RotateAt (rotation, p0, MatrixOrder.Append);
			rotationMatrix.Translate (p1.X-p0.X, p1.Y-p0.Y, MatrixOrder.Append);

			
			points = new Point [linePoints.Count];
			for (int index = 0; index < linePoints.Count; index++)
			{
				// tempVector is a single static instance, overwritten for each point before
				// conversion.
				tempVector.x = linePoints [index].X;
				tempVector.y = linePoints [index].Y;
				// Each pattern point is first converted as if it were a world point, then the
				// matrix turns it about the device origin p0 and shifts it by p1 - p0, which puts
				// the pattern's local origin on the device start of the line.
				points [index] = viewMap.ViewManCtoDC (tempVector);
			}

			rotationMatrix.TransformPoints (points);
			rotationMatrix.Dispose ();
		}

		public override void Draw (ViewMap2D viewMap, Graphics graphics, V2DObjectDrawingFlags drawingFlags)
		{
			try
			{
				// Draws when visible and either not limited to selected drawing, or limited to
				// highlighted drawing with a highlighted owner. The check below also skips drawing
				// whenever highlighted-only drawing is on and the owner is not highlighted.
				if (Visible && (!DrawSelectedOnly || (DrawHighlightedOnly && owner != null && owner.IsHighlighted)))
				{
					if (DrawHighlightedOnly && owner != null)
					{
						if (owner.IsHighlighted == false) return;
					}
					DrawTexture(viewMap, graphics, LineProps.LineColor);
				}
			}
			catch (Exception exc)
			{
				Logging.Log (this, exc.StackTrace, LoggingType.CYLT_CRITICAL);
				return;
			}				
		}

		public override void DrawSelected (ViewMap2D viewMap, Graphics graphics)
		{		
			if (Visible || DrawSelectedOnly)
			{
				if (DrawAlwaysNormal == false)
				{
					// Selected drawing uses the application's selection color unless
					// DrawAlwaysNormal keeps the line's own color.
					DrawTexture (viewMap, graphics, Application.Settings.Selection.SelectionColor);
				}
				else
				{
					Color	originalColor = lineProperties.LineColor;
					DrawTexture (viewMap, graphics, originalColor);
				}				
			}
		}

		/// <summary>
		/// Clone object.
		/// </summary>
		public override object Clone ()
		{
			return new V2DInsulationLine (this);
		}

		public override void GetObjectData (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
            // These key names must match the ones read by the serialization constructor.
            info.AddValue ("Deviations", deviations);
			info.AddValue ("LinePoints", linePoints);
        }
		#endregion Overrides

		#region Properties
		//------------------------------------------------------------------------------------------------------------------
		// Properties
		//------------------------------------------------------------------------------------------------------------------		
		public GDIDeviationLineStyle Deviations
		{
			get
			{
				return deviations;
			}
		}

		/// <summary>
		/// Returns the stored list itself, so changes to it alter what GetLines, the point getters
		/// and drawing produce.
		/// </summary>
		public BaseList<PointF> LinePoints
		{
			get
			{
				return linePoints;
			}
		}
		
		/// <summary>
		/// Builds a round-capped pen in the line color whose width follows the view and coordinate
		/// scales.
		/// </summary>
		public static Pen CreateDINPen(ViewMap2D viewMap, Graphics graphics, LineProperties lineProps, bool ishairline, float[] pattern)
        {
            try
            {

				// calc dcWidth and assemble pen
				float tempWidth = lineProps.Width;
												
				// A width within 0.001 of 0.01, for example 0.0105, is treated as hairline, and
				// hairline pens end up 0.5 wide whatever the scale.
				if (Math.Abs(lineProps.Width - 0.01) < 0.001) ishairline = true;

				double viewManScale = viewMap.ViewMan2D.Scale;
				double coordTransScale = Util.Max (Util.Abs (viewMap.CoordinateTransformation.ScaleX), Util.Abs (viewMap.CoordinateTransformation.ScaleY));

				Pen pen = new Pen (Color.Red);
				pen.DashStyle = DashStyle.Solid;

                // The width is swapped for the scaled value plus 4% only long enough for
                // SetGraphicsUnitWidth to compute the pen width, then set back.
                lineProps.Width = DrawUtil.ComputeAktivViewScaleValue (viewManScale, coordTransScale, tempWidth) * 1.04f;

                pen.Width = lineProps.SetGraphicsUnitWidth(graphics);

                lineProps.Width = tempWidth;
												
				pen.Color = lineProps.LineColor;
				pen.StartCap = pen.EndCap = LineCap.Round;                

				if(ishairline == true) pen.Width = 0.5f;

				return pen;				
            }
            catch (Exception exc)
            {
                // Logs without an owner object and returns null, so callers must handle a missing
                // pen.
                Logging.Log(null, exc.StackTrace, LoggingType.CYLT_CRITICAL);
                return null;
            }
        }

        #endregion
    }
}
