/*
 * Represents a single 2D marker position with its marker properties, drawn as a small X cross.
 * Every geometric query reduces to that one position: the bounding box has zero size, point
 * snapping and selection compare a distance to it, and line snapping and rectangle selection
 * always fail. GetObjectData and the serialization constructor form a matched pair that uses the
 * keys "ptP" and "mP". CreateBaseObject converts the position to world coordinates through the
 * view manager and builds a BasePoint from it.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore.Graphics2D;

namespace Torvolio.CyCore.V2D
{
	[Serializable]
	public class V2DPoint : V2DObject
	{
		/// <summary>
		/// Each constructor copies this into its own instance. Transform and ClipBounds change it
		/// in place, and the Point property hands out this same instance, so callers can mutate it.
		/// </summary>
		protected Vector2 point; // required for serialization
		protected MarkerProperties markerProperties;

		public V2DPoint(Vector2 point, MarkerProperties markerProperties, V2DObjectBehaviorFlags behaviorFlags) : base(behaviorFlags)
		{
			this.point = new Vector2(point);
			this.markerProperties = markerProperties;
		}
		public V2DPoint(Vector2 point, MarkerProperties markerProperties, V2DObjectBehaviorFlags behaviorFlags, int priority) : base(behaviorFlags, priority)
		{
			this.point = new Vector2(point);
			this.markerProperties = markerProperties;
		}
		public V2DPoint(V2DPoint source) : base(source)
		{
			this.point = new Vector2(source.point);
			this.markerProperties = source.markerProperties;
		}
		protected V2DPoint(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// These keys must stay identical to the ones written in GetObjectData, or
			// deserialization fails.
			this.point = (Vector2) info.GetValue("ptP", typeof(Vector2));
			this.markerProperties = (MarkerProperties) info.GetValue("mP", typeof(MarkerProperties));
		}

		public override V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			// Min and max both equal the point, so the box has zero size; a point at (3,4) gives
			// min = max = (3,4).
			V2DBoundingBox result = new V2DBoundingBox();
			result.min.CopyValuesFrom(this.point);
			result.max.CopyValuesFrom(this.point);
			return result;
		}
		public override V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			return GetBoundingBox(viewMan, viewMap);
		}
		public override Line2List GetLines()
		{
			// Lines are produced when the point is visible or DrawSelectedOnly is set; otherwise
			// callers receive null and must handle it.
			if (this.Visible || this.DrawSelectedOnly)
			{
				Vector2 point = new Vector2(this.point);

				Line2List lines = new Line2List();
				// The two diagonals have a half-width of 0.02 in view coordinates: a point at
				// (1,1) gives (0.98,0.98)-(1.02,1.02) and (0.98,1.02)-(1.02,0.98).
				lines.Add(new Line2(point.x - 0.02, point.y - 0.02, point.x + 0.02, point.y + 0.02));
				int lId = lines.Add(new Line2(point.x - 0.02, point.y + 0.02, point.x + 0.02, point.y - 0.02));
				return lines;
			}
			else
				return null;
		}
		public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
		{
			if (viewMan2D == null)
				throw new BaseArgumentNullException("viewMan2D");
			if (viewMan2D.ViewManDoc == null)
				throw new BaseNullReferenceException("viewMan2D.viewManDoc");
			// This check comes after the argument checks, so a null view manager still throws even
			// for objects that are not saved.
			if (this.DontSaveToSymbol)
				return null;

			Point2DProperties pointProps = new Point2DProperties(typeof(BasePoint), 0, this.markerProperties);
			return new BasePoint(viewMan2D.ViewManDoc, true, viewMan2D.ViewManCtoWC(new Vector3(point)), pointProps);
		}
		private void ViewLines(ViewMap2D viewMap, System.Drawing.Graphics graphics, System.Drawing.Color p)
		{
			// The cross is drawn in device pixels, 2 pixels each way from the centre, so it keeps
			// the same screen size at any zoom.
			System.Drawing.Point point = viewMap.ViewManCtoDC(this.point);
			using (System.Drawing.Pen pen = new System.Drawing.Pen(p, 1.0f))
			{
				System.Drawing.Point p1 = new System.Drawing.Point(point.X - 2, point.Y - 2);
				System.Drawing.Point p2 = new System.Drawing.Point(point.X + 2, point.Y + 2);
				graphics.DrawLine(pen, p1, p2);
				p1 = new System.Drawing.Point(point.X - 2, point.Y + 2);
				p2 = new System.Drawing.Point(point.X + 2, point.Y - 2);
				graphics.DrawLine(pen, p1, p2);
			}
		}

		public override void Draw(ViewMap2D viewMap, System.Drawing.Graphics graphics, V2DObjectDrawingFlags drawingFlags)
		{
			if (this.Visible)
			{
				// Drawing happens when DrawSelectedOnly is off, or when it is on and the owner is
				// highlighted under DrawHighlightedOnly.
				if (!this.DrawSelectedOnly || (this.DrawHighlightedOnly && this.owner != null && this.owner.IsHighlighted))
				{
					// This catches the case where DrawSelectedOnly is off but DrawHighlightedOnly
					// still requires a highlighted owner; a null owner imposes no restriction.
					if (this.DrawHighlightedOnly && this.owner != null)
						if (!this.owner.IsHighlighted)
							return;

					System.Drawing.Color drawColor = this.markerProperties.MarkerColor;
					// The Pale flag is applied after Highlighted, so with both flags set the
					// result is a paled highlight colour.
					if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Highlighted))
						drawColor = DrawUtil.HighlightColor;
					if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Pale))
						drawColor = DrawUtil.PaleColorFrom(drawColor);

					ViewLines(viewMap, graphics, drawColor);
				}
			}
		}
		public override void DrawSelected(ViewMap2D viewMap, System.Drawing.Graphics graphics)
		{
			// The else belongs to the inner if. DrawAlwaysNormal draws with the marker colour
			// instead of the selection colour.
			if (this.Visible || this.DrawSelectedOnly)
				if (!this.DrawAlwaysNormal)
					ViewLines(viewMap, graphics, Application.Settings.Selection.SelectionColor);
				else
				{
					System.Drawing.Color drawColor = this.markerProperties.MarkerColor;
					ViewLines(viewMap, graphics, drawColor);
				}
		}
		public override bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance)
		{
			// The comparison is inclusive, so a point exactly at the given distance snaps. A null
			// snapPoint just skips the copy.
			if (distance >= point.GetDistanceTo(this.point))
			{
				if (snapPoint != null)
					snapPoint.CopyValuesFrom(this.point);
				return true;
			}
			return false;
		}
		public override bool SnapToLine(ViewMap2D viewMap, Vector2 point, Line2 snapLine, Vector2 snapPoint, double distance)
		{
			return false;
		}
		public override bool SnapNearestObjPoint(ViewMap2D viewMap, Vector2 point, Vector2 rayDir, double snapRadius, out double distance, out double minLambda, Vector2 snapPoint, double tol)
		{
			minLambda = double.MaxValue;
			distance = double.MaxValue;

			// This normalizes the caller's rayDir vector in place.
			double absRay = rayDir.Normalize();
			Line2 snapRay = new Line2(point, point + rayDir);
			SnapNearestObjPointFromPoints(viewMap, new Vector2[] {this.point}, snapRadius, ref distance, ref minLambda, snapPoint, tol, snapRay);
			// The helper leaves distance at MaxValue when nothing lies within the snap radius, so
			// any real hit falls below half of it.
			return distance < double.MaxValue / 2;
		}
		public override bool SelectByPoint(ViewMap2D viewMap, Vector2 point, ref double distance)
		{
			Vector2 snapPoint = new Vector2();
			// The incoming distance acts as the search radius; it is overwritten with the actual
			// distance only on a hit.
			double localDistance = distance;
			if (SnapToPoint(viewMap, point, snapPoint, localDistance))
			{
				distance = point.GetDistanceTo(snapPoint);
				return true;
			}
			else
				return false;

		}
		public override bool SelectByRect(ViewMap2D viewMap, BBox2 rect, ref double distance)
		{
			return false;
		}

		public override object Clone()
		{
			return new V2DPoint(this);
		}

		public override void Transform(Matrix4 matrix)
		{
			this.point.Transform(matrix);
		}
		public override void ClipBounds(double minVal, double maxVal)
		{
			this.point.Clamp(minVal, maxVal);
		}
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Base data is written first; the keys match those read in the serialization
			// constructor.
			base.GetObjectData (info, context);
			info.AddValue("ptP", this.point);
			info.AddValue("mP", this.markerProperties);
		}

		// Public properties
		//
		public Vector2 Point
		{
			get { return this.point; }
		}
		public MarkerProperties MarkerProps
		{
			get { return this.markerProperties; }
		}
	}
}
