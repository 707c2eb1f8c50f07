/*
 * Shows a filled polygon as an image. When the fill brush is a texture brush, it is scaled,
 * rotated and moved so the texture spans the first contour, and every contour is outlined. The
 * rotation is worked out at construction from the first edge of the first contour; the copy
 * constructor, which Clone uses, copies it instead. CreateBaseObject converts the first four
 * points of that contour to world coordinates and builds a BaseImage from them and from new fill
 * and line property objects built from this one's.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Drawing;

using Torvolio.CyCore.Graphics2D;

namespace Torvolio.CyCore.V2D
{
	[Serializable()]
	public class V2DImage : V2DPolygon
	{
		//-------------------------------- Constructors ---------------------------
		public V2DImage(Poly2 poly, FillProperties fillProperties, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags) : base(poly, fillProperties, lineProperties, behaviorFlags)
		{
			CalcAngle();
		}
		public V2DImage(Poly2Ex poly, FillProperties fillProperties, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags) : base(poly, fillProperties, lineProperties, behaviorFlags)
		{
			CalcAngle();
		}

		public V2DImage(Poly2Ex poly, FillProperties fillProperties, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, int priority) : base(poly, fillProperties, lineProperties, behaviorFlags, priority)
		{
			CalcAngle();
		}

		/// <summary>
		/// The copy constructor does not call CalcAngle; it copies the angle of the source.
		/// </summary>
		public V2DImage(V2DImage source) : base(source)
		{
			angle = source.angle;
		}

		//-------------------------------- Serialization --------------------------
		protected V2DImage(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		//-------------------------------- Methods --------------------------------
		public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
		{
			if (viewMan2D == null)
				throw new BaseArgumentNullException("viewMan2D");
			if (viewMan2D.ViewManDoc == null)
				throw new BaseNullReferenceException("viewMan2D.ViewManDoc");

			// Contour 0 must exist and hold at least four points; otherwise null is returned
			// instead of a BaseImage.
			if (poly == null || poly.Contours == null || poly.Contours[0] == null)
				return null;

			Vector2List points = poly.Contours[0].Points;
			if (points == null || points.Count < 4)
				return null;

            var image2Dproperties = new Image2DProperties(typeof(BaseImage), 0, Filled2DType.Poly);
            image2Dproperties.FillProps = new FillProperties(fillProperties);
            image2Dproperties.LineProps = new LineProperties(lineProperties);

			// Points 0 to 3 are converted from view-manager to world coordinates in order, so the
			// contour's corner order carries over to the BaseImage.
			return new BaseImage
				(
					viewMan2D.ViewManDoc, 
					true, 
					viewMan2D.ViewManCtoWC(new Vector3(points[0])),
					viewMan2D.ViewManCtoWC(new Vector3(points[1])),
					viewMan2D.ViewManCtoWC(new Vector3(points[2])),
					viewMan2D.ViewManCtoWC(new Vector3(points[3])),
					image2Dproperties
				);
                
		}

		public override object Clone()
		{
			return new V2DImage(this);
		}

		//-------------------------------- Private --------------------------------
		float angle = 0;

		/// <summary>
		/// Fills the first contour with the fill brush, then outlines every contour with a scaled
		/// pen; any exception is caught and its stack trace logged, so drawing errors do not reach
		/// the caller.
		/// </summary>
		protected override void Draw(ViewMap2D viewMap, System.Drawing.Graphics graphics)
		{
			try
			{
				System.Drawing.Brush brush = fillProperties.CreateBrush();
				if (brush != null)
				{
					using (brush)
					{
						using (System.Drawing.Drawing2D.GraphicsPath graphicsPath = new System.Drawing.Drawing2D.GraphicsPath())
						{
						Poly2 onePoly = poly.Contours[0];
						System.Drawing.Point[] points = null;

						// The path gets a polygon only when the contour has more than two points;
						// otherwise it stays empty.
						if (onePoly.PointCount > 2)
						{
							points = new System.Drawing.Point[onePoly.PointCount];
							for (int ind = 0; ind < onePoly.PointCount; ind++)
								points[ind] = viewMap.ViewManCtoDC(onePoly.Points[ind]);

							graphicsPath.AddPolygon(points);
						}

						if (brush is System.Drawing.TextureBrush)
						{
							LinePix line0 = new LinePix(points[0], points[1]);
							LinePix line1 = new LinePix(points[1], points[2]);

							// The first edge's pixel length becomes the texture height and the
							// second edge's becomes its width. Example: a 200 by 100 pixel image
							// on a quad with a 50-pixel first edge and a 100-pixel second edge
							// gives sx = 100 / 200 = 0.5 and sy = 50 / 100 = 0.5.
							int height = line0.Length;
							int width = line1.Length;

							System.Drawing.Drawing2D.Matrix matrix = new System.Drawing.Drawing2D.Matrix();
							
							// Util.Max(1, ...) keeps the scale above zero when an edge rounds to
							// zero pixels.
							float sx = (float)Util.Max(1, width)  / (float) ((System.Drawing.TextureBrush)brush).Image.Width;
							float sy = (float)Util.Max(1, height) / (float) ((System.Drawing.TextureBrush)brush).Image.Height;

							// With Append, each step follows the previous one: the texture is
							// scaled to the quad, turned by angle, then moved so its origin sits
							// on the first corner.
							matrix.Scale(sx, sy, System.Drawing.Drawing2D.MatrixOrder.Append);
							matrix.Rotate(angle, System.Drawing.Drawing2D.MatrixOrder.Append);
							matrix.Translate((float)points[0].X, (float)points[0].Y, System.Drawing.Drawing2D.MatrixOrder.Append);

							((System.Drawing.TextureBrush)brush).Transform = matrix;
							matrix.Dispose();
						}

						graphics.FillPath(brush, graphicsPath);
						}
					}
				}

				System.Drawing.Pen pen = null;

				// For the arrow style, the pen is made against a horizontal V2DLine as long as the
				// polygon's bounding-box width; other styles use the plain scaled pen.
				if(lineProperties.LineStyle == LineStyle.Arrow)
				{
					double len = poly.GetBBox().Width;

					var v2ds	= new V2DLine(new Line2(new Vector2(0, 0), new Vector2(len, 0)), lineProperties, V2DObjectBehaviorFlags.None);
					pen			= viewMap.CreateScaledPen(lineProperties, graphics, v2ds);
				}
				else
					pen			= viewMap.CreateScaledPen(lineProperties, graphics);
				if (pen != null)
				{
					using (pen)
					{
						// Outlines cover every contour, whereas the fill above uses only the
						// first.
						foreach (Poly2 onePoly in poly.Contours)
						{
							System.Drawing.Point[] polyPoints = new System.Drawing.Point[onePoly.PointCount];
							for (int ind = 0; ind < onePoly.PointCount; ind++)
								polyPoints[ind] = viewMap.ViewManCtoDC(onePoly.Points[ind]);

							graphics.DrawPolygon(pen, polyPoints);
						}
					}
				}
			}
			catch(Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
			}
		}

		//-------------------------------- Helpers --------------------------
		private void CalcAngle()
		{
			// Adds a quarter turn to the first edge's direction, converts it to degrees as GDI+
			// Matrix.Rotate in Draw expects, and negates the result; a v.Angle of 0 gives -90. The
			// first contour needs at least two points.
			Vector2 v = poly.Contours[0].Points[1] - poly.Contours[0].Points[0];
			angle = (float) -Util.RadiansToDegrees(v.Angle + Math.PI / 2);
			
		}
	}
}
