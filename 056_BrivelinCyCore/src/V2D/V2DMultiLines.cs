using System;
using System.Runtime.Serialization;
using System.Drawing;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A 2D view object consisting of several lines.
	/// </summary>
	[Serializable]
	public class V2DMultiLines : V2DObject
	{					
		/// <summary>
		/// Owned copy of the line style; the constructor replaces a null argument with a default
		/// LineProperties, so Draw and GetDrawingRect never see null.
		/// </summary>
		protected LineProperties lineProperties;
		protected Line2List lines;
		/// <summary>
		/// Cached extent of all line endpoints. It is filled once in the constructor and rebuilt
		/// only in Transform, so changes made to the list returned by Lines leave it stale.
		/// </summary>
		protected V2DBoundingBox boundingBox = new V2DBoundingBox();
	
		/// <summary>
		/// ctor for V2DMultiLines
		/// </summary>
		/// <param name="lines">array of lines</param>
		/// <param name="lineProperties">line properties</param>
		/// <exception cref="BaseArgumentNullException">if lines is null</exception>
		/// <exception cref="BaseInvalidOperationException">if lines.Count == 0</exception>
		public V2DMultiLines(Line2List lines, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags) : 
			base(behaviorFlags)
		{
			// An empty list is rejected because the bounding box would stay empty and every other
			// member assumes at least one line.
			if (lines == null)
				throw new BaseArgumentNullException("lines");
			if (lines.Count <= 0)
				throw new BaseInvalidOperationException("Number of lines must be greater than 0.");
			
			// The list is stored by reference, not copied; the caller and this object share it
			// from here on.
			this.lines = lines;
			this.lineProperties = lineProperties == null ? new LineProperties() : lineProperties;
			
			// The enumerator is disposed by hand because ILine2Enumerator is not known to be
			// IDisposable; the same pattern repeats in every loop below.
			ILine2Enumerator enumerator = this.lines.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					Line2 line = enumerator.Current;
					// Both endpoints are added, so the box covers every line, e.g. lines
					// (0,0)-(2,1) and (1,3)-(4,0) give x 0..4, y 0..3.
					boundingBox.Add(line.p1);
					boundingBox.Add(line.p2);
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}
		}

		/// <summary>
		/// ctor for V2DMultiLines, allows to place onto an arbitrary priority
		/// </summary>
		/// <param name="lines">array of lines</param>
		/// <param name="lineProperties">line properties</param>
		/// <param name="priority">drawing priority</param>
		public V2DMultiLines(Line2List lines, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, 
			int priority) : this(lines, lineProperties, behaviorFlags)
		{
			// This writes the field directly and skips the 0..20 clamp in the DrawingPriority
			// setter, so any int is stored as given.
			this.drawingPriority = priority;
		}

		/// <summary>
		/// copy constructor of V2DMultiLines, internaly used
		/// </summary>
		/// <param name="source">source</param>
		public V2DMultiLines(V2DMultiLines source) :
			base(source)
		{
			// The lines and properties are copied, so transforming the clone leaves the source
			// unchanged. Owner and tag are shared through the base copy constructor.
			this.lines = source.lines.Copy();
			this.lineProperties = new LineProperties(source.lineProperties);
			this.boundingBox = new V2DBoundingBox(source.boundingBox);
		}

		// deserial ctor
		protected V2DMultiLines(SerializationInfo info, StreamingContext context) :
			base(info, context)
		{
			// These keys must match the names written in GetObjectData, or reading old data fails.
			lines = (Line2List)info.GetValue("Lines", typeof(Line2List));
			boundingBox = (V2DBoundingBox)info.GetValue("BoundingBox", typeof(V2DBoundingBox));
			lineProperties = (LineProperties)info.GetValue("LineProperties", typeof(LineProperties));
		}

		#region overrides

		/// <summary>
		/// Get the bounding box of thes object.
		/// </summary>
		/// <param name="viewMan">The view man.</param>
		/// <param name="viewMap">The view map.</param>
		/// <returns>the bounding box</returns>
		public override V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			// The cached box is returned as the same instance, not a copy, so callers that change
			// it change this object's box.
			return boundingBox;
		}

		/// <summary>
		/// Gets the drawing rect, the bounding box inflated by the line width.
		/// </summary>
		/// <param name="viewMan">The view man.</param>
		/// <param name="viewMap">The view map.</param>
		/// <returns>the drawing rect</returns>
		public override V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			// The box returned here is the cached field, so it is copied before the Inflate below.
			V2DBoundingBox drawingRect = new V2DBoundingBox(GetBoundingBox(viewMan, viewMap));
			// inflate by line width
			drawingRect.Inflate(lineProperties.Width / 1000.0);
			
			return drawingRect;
		}

		/// <summary>
		/// Gets a copy of the lines, if this instance is visible or drawn only when selected.
		/// </summary>
		/// <returns>
		/// a copy of the lines; otherwise, <c>null</c>.
		/// </returns>
		public override Line2List GetLines()
		{
			// Hidden objects that are drawn only when selected still give their lines; any other
			// hidden object gives null, and callers must handle that.
			if ((this.Visible) || (this.DrawSelectedOnly))
				return lines.Copy();
			else
				return null;
		}

		/// <summary>
		/// Gets the model.
		/// This function can be used to extract the internal model of a V2DObject into a BaseObject model object.
		/// </summary>
		/// <param name="viewMan2D">The view man2D.</param>
		/// <returns></returns>
		public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
		{
			if (viewMan2D == null)
				throw new BaseArgumentNullException("viewMan2D");
			if (viewMan2D.ViewManDoc == null)
				throw new BaseNullReferenceException("viewMan2D has no document set.");

			// Objects marked not to be saved give null instead of a model object; callers must
			// allow for this.
			if (DontSaveToSymbol)
				return null;

			Line2DProperties lineProps = new Line2DProperties(typeof(BaseMultiLines), 0, this.lineProperties);
			Line3List lines3D = new Line3List();

			ILine2Enumerator enumerator = lines.GetEnumerator();
			try
			{
			while (enumerator.MoveNext())
			{
				Line2 line2D = enumerator.Current;
				// Each 2D line is lifted to a Line3 and converted from view coordinates to world
				// coordinates before it is stored in the model object.
				int index = lines3D.Add(viewMan2D.ViewManCtoWC(new Line3(line2D)));
			}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}

			return new BaseMultiLines(viewMan2D.ViewManDoc, true, lines3D, lineProps);
		}		

		/// <summary>
		/// Shared by Draw and DrawSelected. Each endpoint is mapped to device pixels, and the
		/// caller owns and disposes the pen.
		/// </summary>
		private void DrawLines(ViewMap2D viewMap, System.Drawing.Graphics graphics, 
			System.Drawing.Pen pen)
		{
			 

				ILine2Enumerator enumerator = lines.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					Line2 line2D = enumerator.Current;
					Point p1 = viewMap.ViewManCtoDC(line2D.p1);
					Point p2 = viewMap.ViewManCtoDC(line2D.p2);					
					graphics.DrawLine(pen, p1, p2);
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}
		}
	
		/// <summary>
		/// Draws the object in the given context.
		/// </summary>
		/// <param name="viewMap">The view map.</param>
		/// <param name="graphics">The graphics context.</param>
		/// <param name="drawingFlags">The drawing flags.</param>
		public override void Draw(ViewMap2D viewMap, System.Drawing.Graphics graphics, 
			V2DObjectDrawingFlags drawingFlags)
		{
			if (this.Visible)
			{
				// Objects marked DrawSelectedOnly are still drawn here when DrawHighlightedOnly is
				// set and their owner is highlighted.
				if ((!this.DrawSelectedOnly)||((this.DrawHighlightedOnly && (this.owner!=null) && this.owner.IsHighlighted)))
				{
					// DrawHighlightedOnly hides the object while its owner is not highlighted. An
					// object with no owner is still drawn.
					if (this.DrawHighlightedOnly)
					{
						if (this.owner!=null)
						{
							if (!this.owner.IsHighlighted)
								return;
						}
					}

					// determine line color
					Color lineColor = lineProperties.LineColor;
					// Highlighted is applied first, so when both flags are set the result is a
					// pale version of the highlight color.
					if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Highlighted))
						lineColor = DrawUtil.HighlightColor;
					if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Pale))
						lineColor = (Color)DrawUtil.PaleColorFrom(lineColor);				
					// Pen des richtigen Typs und der richtigen Farbe erzeugen
					using (System.Drawing.Pen pen = new System.Drawing.Pen(lineColor, 0.0F))
					{
						DrawLines(viewMap, graphics, pen);
					}
				}
			}
		}

		
		/// <summary>
		/// Draws the object in highlighted color in the given context
		/// </summary>
		/// <param name="viewMap">The document view.</param>
		/// <param name="graphics">The graphics context.</param>
		public override void DrawSelected(ViewMap2D viewMap, System.Drawing.Graphics graphics)
		{
			if ((this.Visible) || (this.DrawSelectedOnly))
			{
				// DrawAlwaysNormal keeps the object's own color even when it is selected.
				if (!DrawAlwaysNormal)
				{
					using (System.Drawing.Pen pen = new System.Drawing.Pen(
							 Application.Settings.Selection.SelectionColor, 0.0F))
					{
						DrawLines(viewMap, graphics, pen);
					}
				}
				else
				{
					using (System.Drawing.Pen pen = new System.Drawing.Pen(this.lineProperties.LineColor, 0.0F))
					{
						DrawLines(viewMap, graphics, pen);
					}
				}
			}
		}

		/// <summary>
		/// Try to snap to the points of the underlying object. If successful, than snapPoint
		/// is changed accordingly.
		/// </summary>
		/// <param name="viewMap">The active view map</param>
		/// <param name="point">Point to snap to</param>
		/// <param name="snapPoint">Snapped point returned</param>
		/// <param name="distance">snapping radius</param>
		/// <returns>
		/// true, if point was successfully snapped; false otherwise
		/// snapPoint isn't changed in this case.
		/// </returns>
		public override bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance)
		{
			bool found = false;

			// minDistance only has meaning once found is true; the found flag avoids needing a
			// sentinel value.
			double minDistance = 0.0;
			Vector2 snappedPoint = null;

			ILine2Enumerator enumerator = lines.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{

					Line2 line = enumerator.Current;

					// now try endpoint1;
					Vector2 currP = line.p1;
					{
						double currDistance = point.GetDistanceTo(currP);
						// The radius is inclusive: a point exactly at the given distance still
						// snaps.
						if (distance >= currDistance)
						{
							if (!found)
							{
								minDistance = currDistance;
								snappedPoint = currP;
								found = true;
							}
							else
							{
								// The comparison is strict, so on a tie the first endpoint found
								// wins, for example p1 of the first line.
								if (currDistance < minDistance)
								{
									minDistance = currDistance;
									snappedPoint = currP;
								}
							}
						}

						// now try endpoint2;
						currP = line.p2;
						currDistance = point.GetDistanceTo(currP);
						if (distance >= currDistance)
						{
							if (!found)
							{
								minDistance = currDistance;
								snappedPoint = currP;
								found = true;
							}
							else
							{
								if (currDistance < minDistance)
								{
									minDistance = currDistance;
									snappedPoint = currP;
								}
							}
						}
					}

				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}

			if (found)
			{
				// The chosen point is copied into the caller's object; a null snapPoint only
				// reports whether a snap was found.
				if (snapPoint != null)
					snapPoint.CopyValuesFrom(snappedPoint);
				return true;
			}
			else
				return false;
		}

		/// <summary>
		/// Snaps to the line defined by the points of the underlying object.
		/// </summary>
		/// <param name="viewMap">The view map.</param>
		/// <param name="point">The point.</param>
		/// <param name="snapLine">The snap line.</param>
		/// <param name="snapPoint">The snap point.</param>
		/// <param name="distance">The distance.</param>
		/// <returns></returns>
		public override bool SnapToLine(ViewMap2D viewMap,	Vector2 point, Line2 snapLine, 
			Vector2 snapPoint, double distance)
		{
			bool found = false;
			double minDistance = 0.0;
			Vector2 minPoint = null;
			Line2 minLine = null;

			foreach (Line2 currLine in lines)
			{
				Line2 line = currLine;

				// now try line;
				Vector2 currP = line.PerpendicularPoint(point);
				// Only foot points that lie on the segment count. A cursor beyond a segment's end
				// does not snap to that line, even if the extended line is close.
				if (line.OnLineSegment(currP))
				{
					double currDistance = point.GetDistanceTo(currP);
					if (distance >= currDistance)
					{
						if (!found)
						{
							minDistance = currDistance;
							minPoint = currP;
							minLine = line;
							found = true;
						}
						else
						{
							// The comparison is strict, so the first line at the minimum distance
							// is kept.
							if (minDistance > currDistance)
							{
								minDistance = currDistance;
								minPoint = currP;
								minLine = line;
							}
						}
					}
				}
			}

			if (found)
			{
				if  (snapPoint != null)
					snapPoint.CopyValuesFrom(minPoint);
				if (snapLine != null)
					minLine.CopyValuesTo(snapLine);
				return true;
			}
			else
				return false;			
		}
		
		/// <summary>
		/// Checks whether the given point set another one.
		/// </summary>
		/// <param name="viewMap">The view map.</param>
		/// <param name="point">The point.</param>
		/// <param name="distance">The distance measured from the line to the point</param>
		/// <returns></returns>
		public override bool SelectByPoint(ViewMap2D viewMap, Vector2 point, ref double distance)
		{
			// Scratch objects are needed because SnapToLine reports its result by copying into
			// them.
			Line2 snapLine = new Line2();
			Vector2 snapPoint = new Vector2();							
			
			double maxDistance = distance;

			// On a hit, distance is replaced by the actual distance to the nearest segment, so the
			// caller can compare distances across objects.
			if (SnapToLine(viewMap, point, snapLine, snapPoint, maxDistance))
			{
				distance = point.GetDistanceTo(snapPoint);
				return true;
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// not implemented
		/// </summary>
		/// <param name="viewMap"></param>
		/// <param name="rect"></param>
		/// <param name="distance"></param>
		/// <returns></returns>
		public override bool SelectByRect(ViewMap2D viewMap, BBox2 rect, ref double distance)
		{
			
			return false;
		}
		
		/// <summary>
		/// Clones this V2DMultiLines
		/// </summary>
		/// <returns></returns>
		public override object Clone()
		{		
			return new V2DMultiLines(this);
		}
		
		/// <summary>
		/// Transforms this V2DMultiLines
		/// </summary>
		/// <param name="matrix"></param>
		public override void Transform(Matrix4 matrix)
		{
			// Transforms the stored list in place; the box is rebuilt afterwards so snapping and
			// drawing use the new extent.
			lines.Transform(matrix);
			boundingBox = new V2DBoundingBox(lines.GetBBox());
		}

		// serialization
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The base writes BehaviorFlags and DrawingPriority; the deserialization constructor
			// reads them back through base(info, context).
			base.GetObjectData (info, context);
			info.AddValue("Lines", lines);
			info.AddValue("BoundingBox", boundingBox);
			info.AddValue("LineProperties", lineProperties);
		}
		#endregion

		/// <summary>
		/// Gets the line properties object of this V2DMultiLines object
		/// </summary>
		public override LineProperties LineProps
		{
			get { return lineProperties; }
			set { lineProperties = value; }
		}

		/// <summary>
		/// Gets the lines of this V2DMultiLines object
		/// </summary>
		public Line2List Lines
		{
			get { return lines; }
		}
	}
}
