/*
 * Represents one 2D line for a view, either as the segment between its two points or, when
 * Infinite is set, as the unbounded line through them, and handles its bounds, drawing, snapping,
 * selection, serialization and conversion to a BaseLine. An infinite line has no extent of its
 * own, so GetBoundingBox and DrawInfinite clip it by intersecting it with the four edges of a view
 * rectangle in a fixed order. Draw and DrawSelected only choose a color and pass it to DrawObject,
 * which puts that color into lineProperties for pen creation and restores the old one afterwards.
 * SelectByPoint is built on SnapToLine. CreateDINPen is a static pen builder that uses no instance
 * state.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Drawing;
using System.Drawing.Drawing2D;


using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Graphics2D;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// GetObjectData writes the fields under the keys "line" and "lineProperties" and the protected
	/// constructor reads them back by the same keys, so the two must change together.
	/// </summary>
	[Serializable]
	public class V2DLine : V2DObject
	{
		public V2DLine(Line2 line, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags)
			:base(behaviorFlags)
		{
			// Builds its own Line2 from the argument instead of keeping the caller's reference.
			this.line = new Line2(line);
			this.lineProperties = lineProperties;
		}

		public V2DLine(Line2 line, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, int priority)
			:base(behaviorFlags, priority)
		{
			this.line = new Line2(line);
			this.lineProperties = lineProperties;
		}

		public V2DLine(V2DLine source)
			:base(source)
		{			
			this.line = new Line2(source.line);
			// Only the line is rebuilt; the properties object is assigned as it stands.
			this.lineProperties = source.lineProperties;
		}

		// Deserialization constructor.
		protected V2DLine( SerializationInfo info, StreamingContext context ) :
		base(info, context)
		{
			line = (Line2)info.GetValue( "line", typeof(Line2) );
			lineProperties = (LineProperties)info.GetValue( "lineProperties", typeof(LineProperties) );
		}

		/// <summary>
		/// Unlike the public constructors, this one keeps the passed Line2 reference itself;
		/// CreateFromLine uses it and then overwrites the Visible | Selectable flags set here.
		/// </summary>
		private V2DLine(Line2 L, LineProperties F) : base(V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable)
		{
			line = L;
			lineProperties = F;
		}

		public static V2DLine CreateFromLine(Line2 line, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags)
		{
			V2DLine newLine = new V2DLine(line, lineProperties);
			newLine.behaviorFlags = behaviorFlags;
			return newLine;
		}

		#region Members
		/// <summary>
		/// A finite line returns the box of its segment. An infinite line is bounded by where it
		/// crosses the view port: viewMap is used if given, otherwise the first view of viewMan,
		/// and an empty box results when neither gives a ViewMap2D.
		/// </summary>
		override public V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			if (!Infinite)
			{
				return new V2DBoundingBox(line.GetBBox());
			}

			ViewMap2D vMap;
			if (viewMap == null)
			{
				if (viewMan == null || viewMan.Count == 0)
				{
					return new V2DBoundingBox();
				}

				// The as cast yields null when the first entry is not a ViewMap2D, which the next
				// check turns into an empty box.
				vMap = viewMan[0] as ViewMap2D;
			}
			else
			{
				vMap = viewMap;
			}

			if (vMap == null) 
			{
				return new V2DBoundingBox();
			}

			Vector2 min;
			Vector2 max;
			vMap.ViewPortViewManC(out min, out max);

			Vector2 minIntersecting = null;
			Vector2 maxIntersecting = null;
			Vector2 intersect = new Vector2();
			Line2 interLine = null;
			Line2 boundingLine = new Line2(min.x, min.y, max.x, min.y);
			// Either accepted result counts as a crossing. The point is written into the shared
			// intersect vector, which is reused for every edge, so each hit is copied before the
			// next test.
			Line2.IntersectLineResult intersectionResult = line.IntersectLine(boundingLine, 1.0000000000000002e-10, intersect);

			if (intersectionResult == Line2.IntersectLineResult.LinesIntersect || 
				intersectionResult == Line2.IntersectLineResult.SegmentsIntersect)
			{
				minIntersecting = new Vector2(intersect);
				// Remembers the first edge that was crossed; it is used as a fallback when no
				// second crossing is found.
				interLine = new Line2(boundingLine);
			}

			boundingLine.p1 = new Vector2(max.x, min.y);
			boundingLine.p2 = new Vector2(max.x, max.y);
			intersectionResult = line.IntersectLine(boundingLine, 1.0000000000000002e-10, intersect);
			if (intersectionResult == Line2.IntersectLineResult.LinesIntersect || 
				intersectionResult == Line2.IntersectLineResult.SegmentsIntersect)
			{
				if (minIntersecting == null)
				{
					minIntersecting = new Vector2(intersect);
					interLine = new Line2(boundingLine);
				}
				else
				{
					// Any crossing after the first overwrites this, so with three or four hits
					// only the last one is kept.
					maxIntersecting = new Vector2(intersect);
				}
			}
			
			boundingLine.p1 = new Vector2(max.x, max.y);
			boundingLine.p2 = new Vector2(min.x, max.y);
			intersectionResult = line.IntersectLine(boundingLine, 1.0000000000000002e-10, intersect);
			if (intersectionResult == Line2.IntersectLineResult.LinesIntersect || 
				intersectionResult == Line2.IntersectLineResult.SegmentsIntersect)
			{
				if (minIntersecting == null)
				{
					minIntersecting = new Vector2(intersect);
					interLine = new Line2(boundingLine);
				}
				else
				{
					maxIntersecting = new Vector2(intersect);
				}
			}

			boundingLine.p1 = new Vector2(min.x, max.y);
			boundingLine.p2 = new Vector2(min.x, min.y);
			intersectionResult = line.IntersectLine(boundingLine, 1.0000000000000002e-10, intersect);
			if (intersectionResult == Line2.IntersectLineResult.LinesIntersect || 
				intersectionResult == Line2.IntersectLineResult.SegmentsIntersect)
			{
				if (minIntersecting == null)
				{
					minIntersecting = new Vector2(intersect);
					interLine = new Line2(boundingLine);
				}
				else
				{
					maxIntersecting = new Vector2(intersect);
				}
			}

			// Two crossings give a box that spans exactly the visible part of the line.
			if ( (minIntersecting != null) && (maxIntersecting != null))
			{
				V2DBoundingBox box = new V2DBoundingBox();
				box.Add(minIntersecting);
				box.Add(maxIntersecting);
				return box;
			}
			
			// With a single crossing the box becomes the bounds of the whole edge that was hit.
			if ((minIntersecting != null) && (interLine != null))
			{
				return new V2DBoundingBox(interLine.GetBBox());
			}

			return new V2DBoundingBox();
		}

        /// <summary>
        /// Widens the bounding box by scale * width / 1000, with 50 as the scale when there is no
        /// view manager. For example, scale 50 and width 0.5 inflate the box by 0.025.
        /// </summary>
        override public V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			V2DBoundingBox b = GetBoundingBox(viewMan, viewMap);
			double scale = viewMan == null ? 50.0 : viewMan.Scale;
			b.Inflate(scale * lineProperties.Width / (1000.0));
			return b;
		}

		override public Line2List GetLines()
		{
			// Returns a new list holding a new Line2 built from the field, or null when the line
			// is neither visible nor drawn selected-only, so callers must handle null.
			if ( Visible || DrawSelectedOnly)
			{
				Line2List lines = new Line2List();
				lines.Add(new Line2(line));
				return lines;
			}
			else
			{
				return null;
			}
		}
	
		/// <summary>
		/// Converts both end points from view-manager to world coordinates and wraps them in a
		/// BaseLine. It throws when the view manager or its document is null, and returns null for
		/// DontSaveToSymbol or when the converted ends nearly coincide.
		/// </summary>
		override public BaseObject CreateBaseObject(ViewMan2D viewMan2D)
		{
			if (viewMan2D == null)
			{
				throw new BaseArgumentNullException("viewMan2D");
			}

			if (viewMan2D.ViewManDoc == null)
			{
				throw new BaseNullReferenceException("viewMan2D.ViewManDoc");
			}

			if (DontSaveToSymbol)
			{
				return null;
			}

			bool isSectionView = viewMan2D is ViewManSection;
			Vector3 basep1 = viewMan2D.ViewManCtoWC(new Vector3(line.p1));
			Vector3 basep2 = viewMan2D.ViewManCtoWC(new Vector3(line.p2));

			if (basep1.NearEqual(basep2))
			{
				return null;
			}

			return new BaseLine(viewMan2D.ViewManDoc, isSectionView, basep1, basep2, new Line2DProperties(typeof(BaseLine), 0, lineProperties));
		}

		#region Drawing
		/// <summary>
		/// The scaled pen is created from lineProperties, so the wanted color is written there
		/// first and the saved color is put back in finally, even if pen creation or drawing
		/// throws. A null pen means nothing is drawn, and a created pen is disposed after use.
		/// </summary>
		private void DrawObject(ViewMap2D viewMap, System.Drawing.Graphics graphics, System.Drawing.Color lineColor)
		{
			Color saveColor = lineProperties.LineColor;
			try
			{
				lineProperties.LineColor = lineColor;
				Pen pen = viewMap.CreateScaledPen(lineProperties, graphics, this);

				if ( pen != null )
				{
					using(pen)
					{
						if (Infinite)
						{
							DrawInfinite(viewMap, graphics, pen);
						}
						else
						{
							DrawNormal(viewMap, graphics, pen);
						}
					}
				}
			}
			finally
			{
				lineProperties.LineColor = saveColor;
			}
		}

		/// <summary>
		/// With DrawSelectedOnly set, the line is drawn here only when DrawHighlightedOnly is also
		/// set and the owner is highlighted; the inner check drops highlight-only lines whose owner
		/// is not highlighted.
		/// </summary>
		override public void Draw(ViewMap2D viewMap, System.Drawing.Graphics graphics, V2DObjectDrawingFlags drawingFlags)
		{
			if ( Visible )
			{
				if ( (!DrawSelectedOnly) 
					|| (DrawHighlightedOnly && owner != null && owner.IsHighlighted))
				{
					if (DrawHighlightedOnly && owner != null && !owner.IsHighlighted)
					{
						return;
					}

					Color lineColor = lineProperties.LineColor;

					if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Highlighted))
					{
						lineColor = DrawUtil.HighlightColor;
					}

					// Runs after the highlight step, so when both flags are set the highlight
					// color is the one that gets paled.
					if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Pale))
					{
						lineColor = DrawUtil.PaleColorFrom(lineColor);
					}

					this.DrawObject(viewMap, graphics, lineColor);
				}
			}
		}

		/// <summary>
		/// Uses the application's selection color unless DrawAlwaysNormal asks for the line's own
		/// color.
		/// </summary>
		override public void DrawSelected(ViewMap2D viewMap, System.Drawing.Graphics graphics)
		{
			if ( Visible || DrawSelectedOnly)
			{
				if (!DrawAlwaysNormal)
				{
					DrawObject(viewMap, graphics, Application.Settings.Selection.SelectionColor);
				}
				else
				{
					Color lineColor = lineProperties.LineColor;
					DrawObject(viewMap, graphics, lineColor);
				}
			}
		}
		#endregion Drawing

		/// <summary>
		/// Snaps to the nearer end point within distance, and a tie goes to p1. For example, d1 =
		/// 3, d2 = 2 and distance 2.5 give p2. An infinite line has no end points to snap to.
		/// </summary>
		override public bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance)
		{
			if (Infinite)
			{
				return false;
			}

			double d1 = point.GetDistanceTo(line.p1);
			double d2 = point.GetDistanceTo(line.p2);

			if ((d1 <= d2) && (d1 <= distance))
			{
				if (snapPoint != null)
				{
					snapPoint.CopyValuesFrom(line.p1);
				}
				
				return true;
			}
			else if ((d1 > d2) && (d2 <= distance))
			{
				if (snapPoint != null)
				{
					snapPoint.CopyValuesFrom(line.p2);
				}
				
				return true;
			}
			return false;
		}

		override public bool SnapToLine(ViewMap2D viewMap, Vector2 point, Line2 snapLine, Vector2 snapPoint, double distance)
		{
			// A zero-length line has no direction, so no perpendicular foot exists.
			if (line.p1.NearEqual(line.p2))
			{
				return false;
			}

			Vector2 per;
			try
			{
				// Any failure here is logged and treated as no snap instead of being passed on.
				per = line.PerpendicularPoint(point);
			}
			catch(Exception exc)
			{
                Logging.Log(this, exc.Message, exc, LoggingType.Error);
				return false;
			}

			if (!Infinite)
			{
				// A finite line only snaps when the foot of the perpendicular lies on the segment.
				if (!line.OnLineSegment(per))
				{
					return false;
				}
			}

			// The limit is inclusive: a point exactly distance away still snaps.
			if (distance >= point.GetDistanceTo(per))
			{
				if (snapLine != null)
				{
					line.CopyValuesTo(snapLine);
				}

				if (snapPoint != null)
				{
					snapPoint.CopyValuesFrom(per);
				}

				return true;
			}

			return false;
		}

		/// <summary>
		/// Both outputs start at double.MaxValue, so the result is true only when the shared helper
		/// found a candidate and lowered distance below half that value. Normalize is called on the
		/// caller's rayDir before the ray line is built from point.
		/// </summary>
		override public bool SnapNearestObjPoint(ViewMap2D viewMap, Vector2 point, Vector2 rayDir, double snapRadius, out double distance, out double minLambda, Vector2 snapPoint, double tol)
		{
			minLambda = double.MaxValue;
			distance = double.MaxValue;

			if (Infinite)
			{
				return false;
			}
			
			rayDir.Normalize();
			Line2 rayLine = new Line2();
			rayLine.p1 = point;
			rayLine.p2 = point + rayDir;

			Vector2[] contourPoints = new Vector2[2];
			contourPoints[0] = line.p1;
			contourPoints[1] = line.p2;

			V2DObject.SnapNearestObjPointFromPoints(viewMap, contourPoints, snapRadius, ref distance, ref minLambda, snapPoint, tol, rayLine);

			return (distance < double.MaxValue / 2);
		}

		/// <summary>
		/// The local line hides the field and only collects the snap result. On success distance is
		/// replaced by the real distance to the snapped point, so callers can compare candidates.
		/// </summary>
		override public bool SelectByPoint(ViewMap2D viewMap, Vector2 point, ref double distance)
		{
			Line2 line = new Line2();
			Vector2 p = new Vector2();
			double tmpDistance = distance;
			if(SnapToLine(viewMap, point, line, p, tmpDistance))
			{
				distance = point.GetDistanceTo(p);
				return true;
			}

			return false;
		}

		/// <summary>
		/// Rectangle selection never picks this object.
		/// </summary>
		override public bool SelectByRect(ViewMap2D viewMap, BBox2 rect, ref double distance)
		{
			return false;		
		}

		override public Object Clone()
		{
			return new V2DLine(this);
		}

		/// <summary>
		/// Clamps each coordinate of both end points in place.
		/// </summary>
		public override void ClipBounds(double minVal, double maxVal)
		{
			line.p1.Clamp(minVal, maxVal);
			line.p2.Clamp(minVal, maxVal);
		}

		override public void Transform(Matrix4 matrix)
		{
			line.Transform(matrix);
		}

		/// <summary>
		/// The base data must be written first, matching the base deserialization constructor that
		/// runs before this class reads its own keys.
		/// </summary>
		override public void GetObjectData( SerializationInfo info, StreamingContext context ) 
		{
			base.GetObjectData(info, context); // zuerst Basisklasse
			info.AddValue("line", line);
			info.AddValue("lineProperties", lineProperties);
		}
		#endregion Members

		#region Properties
		/// <summary>
		/// Returns the stored Line2 itself, so changes made through it change this object.
		/// </summary>
		public Line2 Line
		{
			get
			{
				return line;
			}
		}
		public override LineProperties LineProps
		{
			get
			{
				return lineProperties;
			}
			set { lineProperties = value; }
		}
		#endregion Properties

		#region fields
		protected Line2 line;
		protected LineProperties lineProperties;
		#endregion fields

		#region private methods

		private void DrawNormal(ViewMap2D viewMap2D, System.Drawing.Graphics graphics, System.Drawing.Pen pen)
		{
			System.Drawing.Point pt1 = viewMap2D.ViewManCtoDC(line.p1);
			System.Drawing.Point pt2 = viewMap2D.ViewManCtoDC(line.p2);

			graphics.DrawLine(pen,pt1,pt2);
		}

		/// <summary>
		/// The clip rectangle is the printing ClipBox when one is set and not empty, otherwise the
		/// view port. Vertical and horizontal lines keep their fixed coordinate and only stretch
		/// across the rectangle.
		/// </summary>
		private void DrawInfinite(ViewMap2D viewMap2D, System.Drawing.Graphics graphics, System.Drawing.Pen pen)
		{
			Vector2 p1 = new Vector2(line.p1);
			Vector2 p2 = new Vector2(line.p2);
			Vector2 min = new Vector2();
			Vector2 max = new Vector2();

			if (Application.IsPrinting && viewMap2D.ClipBox != null && !viewMap2D.ClipBox.IsEmpty)
			{
				min.CopyValuesFrom(viewMap2D.ClipBox.min);
				max.CopyValuesFrom(viewMap2D.ClipBox.max);
			}
			else
			{
				viewMap2D.ViewPortViewManC(out min, out max);
			}

			if (Util.NearEqual(line.p1.x, line.p2.x))
			{
				// Min and Max make the order of the rectangle's corners irrelevant.
				p1.y = Util.Min(min.y, max.y);
				p2.y = Util.Max(min.y, max.y);
			}
			else if (Util.NearEqual(line.p1.y, line.p2.y))
			{
				p1.x = Util.Min(min.x, max.x);
				p2.x = Util.Max(min.x, max.x);
			}
			else
			{
				// Same edge walk as GetBoundingBox; when no edge is crossed, the two stored points
				// are drawn unchanged.
				Vector2 minIntersecting = null;
				Vector2 maxIntersecting = null;
				Vector2 intersect = new Vector2();
				Line2 interLine = null;
				Line2 boundingLine = new Line2(min.x, min.y, max.x, min.y);
				Line2.IntersectLineResult intersectionResult = line.IntersectLine(boundingLine, 1.0000000000000002e-10, intersect);

				if (intersectionResult == Line2.IntersectLineResult.LinesIntersect || 
					intersectionResult == Line2.IntersectLineResult.SegmentsIntersect)
				{
					minIntersecting = new Vector2(intersect);
					interLine = new Line2(boundingLine);
				}

				boundingLine.p1 = new Vector2(max.x, min.y);
				boundingLine.p2 = new Vector2(max.x, max.y);
				intersectionResult = line.IntersectLine(boundingLine, 1.0000000000000002e-10, intersect);
				if (intersectionResult == Line2.IntersectLineResult.LinesIntersect || 
					intersectionResult == Line2.IntersectLineResult.SegmentsIntersect)
				{
					if (minIntersecting == null)
					{
						minIntersecting = new Vector2(intersect);
						interLine = new Line2(boundingLine);
					}
					else
					{
						maxIntersecting = new Vector2(intersect);
					}
				}

				boundingLine.p1 = new Vector2(max.x, max.y);
				boundingLine.p2 = new Vector2(min.x, max.y);
				intersectionResult = line.IntersectLine(boundingLine, 1.0000000000000002e-10, intersect);
				if (intersectionResult == Line2.IntersectLineResult.LinesIntersect || 
					intersectionResult == Line2.IntersectLineResult.SegmentsIntersect)
				{
					if (minIntersecting == null)
					{
						minIntersecting = new Vector2(intersect);
						interLine = new Line2(boundingLine);
					}
					else
					{
						maxIntersecting = new Vector2(intersect);
					}
				}

				boundingLine.p1 = new Vector2(min.x, max.y);
				boundingLine.p2 = new Vector2(min.x, min.y);
				intersectionResult = line.IntersectLine(boundingLine, 1.0000000000000002e-10, intersect);
				if (intersectionResult == Line2.IntersectLineResult.LinesIntersect || 
					intersectionResult == Line2.IntersectLineResult.SegmentsIntersect)
				{
					if (minIntersecting == null)
					{
						minIntersecting = new Vector2(intersect);
						interLine = new Line2(boundingLine);
					}
					else
					{
						maxIntersecting = new Vector2(intersect);
					}
				}

				if ( (minIntersecting != null) && (maxIntersecting != null))
				{
					p1 = minIntersecting;
					p2 = maxIntersecting;
				}
				else if ((minIntersecting != null) && (interLine != null))
				{
					// With one crossing the drawn line runs along the edge that was hit.
					p1 = interLine.p1;
					p2 = interLine.p2;
				}
			}

			System.Drawing.Point pt1 = viewMap2D.ViewManCtoDC(p1);
			System.Drawing.Point pt2 = viewMap2D.ViewManCtoDC(p2);

			graphics.DrawLine(pen,pt1,pt2);
		}



		#endregion
        #region PublicMethods
        // use this method for drawing a DIN-Entry in LL
        public static System.Drawing.Pen CreateDINPen(ViewMap2D viewMap, System.Drawing.Graphics graphics, LineProperties lineProps, bool ishairline, float[] pattern) 
        {
            // Builds a red pen with a custom dash pattern and then sets its color from lineProps.
            // lineProps.Width is changed to compute the pen width and set back afterwards, and the
            // caller's pattern array is scaled in place. Any exception disposes the pen, logs the
            // stack trace and returns null.
            Pen standardPen = null;
            try
            {
                #region setLineWidth if Hairline
                // A width within 0.001 of 0.01 is treated as a hairline; for example 0.0105
                // qualifies.
                if (Math.Abs(lineProps.Width - 0.01) < 0.001)
                    ishairline = true;
                #endregion
                #region get Scale values and store default linewidth
                double aktScale = viewMap.ViewMan2D.Scale;
                // Takes the larger absolute axis scale of the view transformation.
                double aktViewScale = CyMath.Util.Max(CyMath.Util.Abs(viewMap.CoordinateTransformation.ScaleX), CyMath.Util.Abs(viewMap.CoordinateTransformation.ScaleY));
                float lineWidthpuffer = lineProps.Width;
                #endregion
                standardPen = new System.Drawing.Pen(Color.Red);
                standardPen.DashStyle = DashStyle.Custom;
                #region get environment GeometricUnitsPerDrawingUnit and adjust Pen Width

                // On screen the width is first scaled for the active view and multiplied by 1.04
                // before SetGraphicsUnitWidth turns it into the pen width; when printing the
                // stored width is used directly.
                if (!Torvolio.CyCore.Application.IsPrinting)  //for screen scale width
                    lineProps.Width = Torvolio.CyGUI.Drawing.DrawUtil.ComputeAktivViewScaleValue(aktScale, aktViewScale, lineWidthpuffer) * 1.04F;
                standardPen.Width = lineProps.SetGraphicsUnitWidth(graphics);
                lineProps.Width = lineWidthpuffer;
                #endregion
                #region prepare ishairline
                // A pen thinner than one unit is drawn as a hairline on screen, but printing
                // clears the flag whatever was decided before.
                if (standardPen.Width < 1.0F)
                    ishairline = true;

                if (Torvolio.CyCore.Application.IsPrinting)
                    ishairline = false;
                #endregion
                #region set Color and LineWith
                standardPen.Color = lineProps.LineColor;
                float basisUnits = 1.0F;
                double unitFactor;
                #endregion
                #region part for hairline
                // A hairline pen is drawn one unit wide, and its computed width is kept so the
                // dashes can still be scaled by it.
                if (ishairline)
                {
                    float tempLineWidth = standardPen.Width;
                    standardPen.Width = 1;
                    basisUnits = tempLineWidth;
                }
                #endregion

                // Dash lengths are scaled by basisUnits divided by the original width. For
                // example, a width of 0.5 without hairline gives factor 2 and turns {4, 2} into
                // {8, 4}.
                unitFactor = (1 / (double)lineWidthpuffer) * basisUnits;
                for (int i = 0; i < pattern.Length; ++i)
                {
                    pattern[i] *= (float)unitFactor;
                }

                standardPen.DashPattern = pattern;


                return standardPen;
            }
            catch (Exception exc)
            {
                if (standardPen != null)
                    standardPen.Dispose();
                Logging.Log(null, exc.StackTrace, LoggingType.Error);
                return null;
            }
        }
        #endregion
    }
}
