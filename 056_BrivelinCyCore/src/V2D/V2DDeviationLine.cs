/*
 * A 2D view line drawn as a deviation pattern instead of a straight segment. The deviation style
 * builds a list of pattern points from the line's length, and that list is stored and serialized
 * with the object. Whenever the line is measured or drawn, the points are rotated about the origin
 * by the line's angle and then shifted so the origin lands on p1, so the list is laid out from the
 * origin along the positive x axis. GetLines and GetBoundingBox apply this in the line's own
 * coordinates, while Draw and DrawSelected go through DrawIt and CreateLinePoints to get device
 * points for a scaled pen. SetLine rebuilds the pattern for a new length, while SetP1AndP2 only
 * moves the endpoints.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyCore.V2D
{
	[Serializable()]
	public class V2DDeviationLine : V2DLine
	{
		#region Fields
		
		/// <summary>
		/// The two main constructors store the caller's style instance itself, but the copy
		/// constructor copies values into this initializer's own instance.
		/// </summary>
		protected GDIDeviationLineStyle deviations = new GDIDeviationLineStyle();
		
		/// <summary>
		/// Rebuilt from the line length by the constructors and SetLine, but not by SetP1AndP2.
		/// </summary>
		BaseList<PointF> linePoints = new BaseList<PointF>();
		
		#endregion
		
		#region Constructors
		
		public V2DDeviationLine(Line2 line, LineProperties lineProperties,
		                        GDIDeviationLineStyle deviations,
		                        V2DObjectBehaviorFlags behaviorFlags):base(line, lineProperties, behaviorFlags)
		{
			this.deviations = deviations;
			this.linePoints = this.deviations.CreateLinePoints(line.Length);
		}

		public V2DDeviationLine(Line2 line, LineProperties lineProperties, 
		                        GDIDeviationLineStyle deviations, V2DObjectBehaviorFlags behaviorFlags, int priority)
			:base(line, lineProperties, behaviorFlags, priority)
		{
			this.deviations = deviations;
			this.linePoints = this.deviations.CreateLinePoints(line.Length);
		}
		
		/// <summary>
		/// Create a copy of source.
		/// </summary>
		public V2DDeviationLine(V2DDeviationLine source) : base(source)
		{
			// Copying into this object's own style instance and into a new list keeps the clone
			// from sharing either with the source.
			this.deviations.CopyValuesFrom(source.deviations);
			this.linePoints = new BaseList<PointF>(source.linePoints);
		}
		#endregion
		
		#region Serliazation
		
		protected V2DDeviationLine(SerializationInfo info, StreamingContext context):
		base(info, context)
		{
			// Same key that GetObjectData writes the style under.
			deviations = (GDIDeviationLineStyle)info.GetValue(A.PP.L(34692),typeof(GDIDeviationLineStyle));
			try
			{
				linePoints = (BaseList<PointF>)info.GetValue(A.PP.L(34713),typeof(BaseList<PointF>));
			}
			catch
			{
				// When no readable point list is stored, the pattern is regenerated from the
				// restored style and the line length.
				linePoints = deviations.CreateLinePoints(line.Length);
			}
		}
		
		#endregion
		
		#region Properties
		
		#endregion
		
		#region Methods
		
		/// <summary>
		/// Static scratch vector shared by every instance; CreateLinePointsWC overwrites it for
		/// each pattern point.
		/// </summary>
		static Vector2 pc = new Vector2();
		
		/// <summary>
		/// Returns a Line2List that represents the edges of this object's lines.
		/// </summary>
		/// <returns></returns>
		public override Line2List GetLines()
		{
			try
			{
				if ((!Visible) && (!DrawSelectedOnly))
				{
					/// Return null when the object is not drawn
					return null;
				}
				
				ViewMap2D viewMap2D = Application.ActiveViewMap as ViewMap2D;
				if (viewMap2D == null)
				{
					return null;
				}
				
				Line2List lineList = new Line2List();
				
				/// Get start point on screen (wc -> dc)
				PointF p0 = new PointF(0.0f,0.0f);
				
				/// Get end points on screen (wc -> dc)
				PointF p1 = new PointF((float)line.p1.x,(float)line.p1.y);
				// The direction from p1 to p2 is turned into degrees, because Matrix.RotateAt
				// takes degrees; for p1 (0,0) and p2 (0,5), Atan2 gives 90.
				double dx = line.p2.x - line.p1.x;
				double dy = line.p2.y - line.p1.y;
				
				float angle = (float)(Math.Atan2(dy, dx)*180.0/Math.PI);
				
				Matrix matrix = new Matrix();
				// Rotation about the origin comes first and the shift by p1 second, so pattern
				// point (4,0) on a line from (2,3) to (2,8) becomes (0,4) and then (2,7).
				matrix.RotateAt(angle, p0, MatrixOrder.Append);
				matrix.Translate(p1.X-p0.X, p1.Y-p0.Y, MatrixOrder.Append);
				
				PointF[] points = new PointF[linePoints.Count];
				for(int i=0; i<linePoints.Count; i++)
				{
					points[i] = linePoints[i];
				}
				matrix.TransformPoints(points);
				matrix.Dispose();
				
				// Consecutive points are joined, so a list with fewer than two points yields an
				// empty Line2List.
				for(int i=1; i<points.Length; i++)
				{
					int dummy = lineList.Add(new Line2(points[i-1].X, points[i-1].Y, points[i].X, points[i].Y));
				}
				
				return lineList;
			}
			catch(Exception e)
			{
				Logging.Log(this,e.StackTrace, LoggingType.Error);
				return null;
			}
		}
		
		public override V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			// Infinite lines always use the base box.
			if (!Infinite)
			{
				// GetLines returns null when hidden or when no 2D view is active; the base box is
				// used then.
				Line2List lines = GetLines();
				if (lines != null)
				{
					return new V2DBoundingBox(lines.GetBBox());
				}
			}
			return base.GetBoundingBox(viewMan, viewMap);
		}
		
		private void DrawIt(ViewMap2D viewMap, Graphics graphics, Color color)
		{
			// The line color is swapped in only so CreateScaledPen picks it up; the finally block
			// restores it even when drawing throws.
			Color origLineColor = lineProperties.LineColor;
			
			try
			{
				lineProperties.LineColor = color;
				using (Pen pen = viewMap.CreateScaledPen(lineProperties, graphics, this))
				{
					if(pen != null)
					{
						Point[] points;
						CreateLinePoints(viewMap, out points);
						// The array is empty when there is no view map or the line is too short to
						// have a direction.
						if (points.Length > 0)
						{
							graphics.DrawLines(pen, points);
						}
					}
				}
			}
			catch (Exception e)
			{
				Logging.Log(this,e.StackTrace, LoggingType.Error);
			}
			finally
			{
				lineProperties.LineColor = origLineColor;
			}
		}
		
		/// <summary>
		/// Puts the line onto the two points (view manager coordinates); the deviation pattern
		/// then runs along the new line.
		/// </summary>
		public void SetP1AndP2(Vector2 p1, Vector2 p2)
		{
			// Values are copied into the existing endpoint vectors, and linePoints stays as built
			// for the previous length.
			line.p1.CopyValuesFrom(p1);
			line.p2.CopyValuesFrom(p2);
		}

		/// <summary>
		/// Creates an array of points for drawing the linear part of this object.
		/// </summary>
		/// <param name="viewMap"></param>
		/// <param name="points"></param>
		public void CreateLinePoints(ViewMap2D viewMap, out Point[] points)
		{
			if (viewMap == null)
			{
				points = new Point[0];
				return;
			}
			
			// The origin is converted too because it is the pivot of the rotation in device space.
			PointF p0 = (PointF)viewMap.ViewManCtoDC(new Vector2());
			PointF p1 = (PointF)viewMap.ViewManCtoDC(line.p1);
			PointF p2 = (PointF)viewMap.ViewManCtoDC(line.p2);
			
			CreateLinePointsWC(viewMap, p0, p1, p2, out points);
		}
		
		/// <summary>
		/// Creates an array of points for drawing the linear part of this object in device coordinates.
		/// </summary>
		/// <param name="viewMap"></param>
		/// <param name="points"></param>
		public void CreateLinePointsWC(ViewMap2D viewMap, PointF p0, PointF p1, PointF p2, out Point[] points)
		{
			float dx = p2.X-p1.X;
			float dy = p2.Y-p1.Y;
			
			// A squared length below 1e-7 has no usable angle, so nothing is drawn.
			if(dx*dx + dy*dy < 1e-7f)
			{
				points = new Point[0];
				return;
			}
			
			float angle = (float)(Math.Atan2(dy, dx)*180.0/Math.PI);
			
			Matrix matrix = new Matrix();
			matrix.RotateAt(angle, p0, MatrixOrder.Append);
			matrix.Translate(p1.X-p0.X, p1.Y-p0.Y, MatrixOrder.Append);
			
			points = new Point[linePoints.Count];
			for(int i=0; i<linePoints.Count; i++)
			{
				// Each pattern point is mapped with ViewManCtoDC first, and the rotation and shift
				// built from the device endpoints are applied to the result afterwards.
				pc.x = (double)linePoints[i].X;
				pc.y = (double)linePoints[i].Y;
				points[i] = viewMap.ViewManCtoDC(pc);
			}
			matrix.TransformPoints(points);
			matrix.Dispose();
		}
		
		/// <summary>
		/// You may change line character by inheriting from this class and overriding this method
		/// </summary>
		/// <param name="viewMap"></param>
		/// <param name="graphics"></param>
		/// <param name="drawingFlags"></param>
		public override void Draw(ViewMap2D viewMap, Graphics graphics, V2DObjectDrawingFlags drawingFlags)
		{
			try
			{
				// Hidden objects never draw; with DrawSelectedOnly set, drawing happens only if
				// DrawHighlightedOnly is set and the owner exists and is highlighted.
				if ((!Visible) || (
				                   (DrawSelectedOnly) &&
				                   !( DrawHighlightedOnly && (owner != null) && owner.IsHighlighted)))
				{
					return;
				}
				
				// Highlight-only objects are skipped while their owner is not highlighted.
				if(DrawHighlightedOnly && owner != null && !owner.IsHighlighted)
				{
					return;
				}
				
				/// Draw
				DrawIt(viewMap, graphics, LineProps.LineColor);
			}
			catch (Exception e)
			{
				Logging.Log(this,e.StackTrace, LoggingType.Error);
			}
		}
		
		public override void DrawSelected(ViewMap2D viewMap, Graphics graphics)
		{
			if ((!Visible) && (!DrawSelectedOnly))
			{
				return;
			}
			
			// With DrawAlwaysNormal, a selected line keeps its own color instead of the selection
			// color.
			if (!DrawAlwaysNormal)
			{
				DrawIt(viewMap, graphics, Application.Settings.Selection.SelectionColor);
			}
			else
			{
				Color color = lineProperties.LineColor;
				DrawIt(viewMap, graphics, color);		
			}
		}
		
		public override object Clone()
		{
			return new V2DDeviationLine(this);
		}
		
		/// <summary>
		/// These keys must match the ones read by the deserialization constructor.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue(A.PP.L(34692), deviations);
			info.AddValue(A.PP.L(34713),linePoints);
		}
		
		#endregion
		
		
		public GDIDeviationLineStyle Deviations
		{
			get { return deviations; }
		}
		
		public BaseList<PointF> LinePoints
		{
			get { return linePoints; }
		}
		
		public static Pen CreateDINPen(ViewMap2D viewMap, Graphics graphics, LineProperties lineProps, bool ishairline, float [] pattern)
		{
			try
			{
				// A width within 0.001 of 0.01 is treated as a hairline whatever the caller
				// passed.
				if(Math.Abs(lineProps.Width-0.01) < 0.001)
				{
					ishairline = true;
				}
				
				double viewScale = viewMap.ViewMan2D.Scale;
				double mapScale = Util.Max(Util.Abs(viewMap.CoordinateTransformation.ScaleX), Util.Abs(viewMap.CoordinateTransformation.ScaleY));
				float origWidth = lineProps.Width;
				
				
				Pen dinPen = new Pen(Color.Red);
				
				dinPen.DashStyle = DashStyle.Solid;
				// The view-scaled width, enlarged by 4 percent, is written into lineProps only so
				// SetGraphicsUnitWidth converts it; the next lines restore the original width.
				lineProps.Width = DrawUtil.ComputeAktivViewScaleValue(viewScale, mapScale, origWidth)*1.04f;
				dinPen.Width = lineProps.SetGraphicsUnitWidth(graphics);
				lineProps.Width = origWidth;
				
				dinPen.Color = lineProps.LineColor;
				dinPen.StartCap = dinPen.EndCap = LineCap.Round;
				
				if(ishairline)
				{
					// Hairlines get a fixed width of 0.5 instead of the scaled width.
					dinPen.Width = 0.5f; /// Pen torn problem in spooler.
					
				}
				
				return dinPen;
			}
			catch (Exception e)
			{
				Logging.Log(null, e.StackTrace, LoggingType.Error);
			}
			// Reached only after an exception was logged, so callers must handle a null pen.
			return null;
		}
		
		internal void SetLine(Vector2 p1, Vector2 p2)
		{
			// Wraps the endpoints in a Line2 so the pattern is rebuilt by the overload below.
			this.SetLine(new Line2(p1, p2));
		}
		
		internal void SetLine(Line2 line)
		{
			try
			{
				this.line = line;
				// The pattern is regenerated for the new length, unlike SetP1AndP2.
				linePoints = deviations.CreateLinePoints(line.Length);
			}
			catch (Exception e)
			{
				Logging.Log(this,e.StackTrace, LoggingType.Error);
			}
		}
	}
}
