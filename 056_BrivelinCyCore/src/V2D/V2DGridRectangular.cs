/*
 * Draws a rectangular lattice of one-pixel dots spaced stepX by stepY around origin, and snaps
 * points to the nearest lattice node. Draw and DrawSelected choose a colour from the visibility,
 * highlight and selection state and pass it to DrawGrid, which walks the nodes inside the visible
 * area. SnapToPoint scans outward from origin for the cell holding the point and rounds to that
 * cell's nearest corner; SelectByPoint reuses it and reports the distance. Drawing and snapping
 * both give up when nodes would lie closer than minPixelDistance pixels apart. Transform leaves
 * the grid unchanged, and no bounds or lines are reported.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;

using Torvolio.CyCore;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;

using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo.Drawing;

namespace Torvolio.CyCore.V2D
{
	[Serializable()]
	public class V2DGridRectangular : V2DObject
	{
		/// <summary>
		/// Smallest on-screen node spacing, in pixels, for drawing or snapping; a rounded spacing
		/// of 5 pixels or less makes DrawGrid and SnapToPoint return early.
		/// </summary>
		protected const int minPixelDistance = 6;

		//-------------------------------- Members --------------------------------
		protected Vector2				origin;
		protected double				stepX;
		protected double				stepY;
		/// <summary>
		/// Only MarkerColor is read: it is the dot colour in Draw, and in DrawSelected when
		/// DrawAlwaysNormal is set.
		/// </summary>
		protected MarkerProperties		markerProperties;

		//-------------------------------- Constructors ---------------------------
		public V2DGridRectangular(Vector2 origin, double stepX, double stepY, MarkerProperties markerProperties, V2DObjectBehaviorFlags behaviorFlags) : base(behaviorFlags)
		{
			this.origin					= origin;
			this.stepX					= stepX;
			this.stepY					= stepY;
			this.markerProperties		= markerProperties;
		}

		public V2DGridRectangular(V2DGridRectangular source) : base(source)
		{
			// origin is assigned by reference, so a clone shares the same Vector2 instance with
			// its source.
			this.origin					= source.origin;
			this.stepX					= source.stepX;
			this.stepY					= source.stepY;
			this.markerProperties		= source.markerProperties;
		}

		//-------------------------------- Serialization --------------------------
		protected V2DGridRectangular(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			origin						= (Vector2)			info.GetValue("Gorigin",	typeof(Vector2));
			stepX						= (double)			info.GetValue("GstepX",		typeof(double));
			stepY						= (double)			info.GetValue("GstepY",		typeof(double));
			markerProperties			= (MarkerProperties)info.GetValue("MMarkProperties",typeof(MarkerProperties));
		}

		//-------------------------------- Methods --------------------------------
		public override V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			// there are too many elements to draw, do not encompass everything
			return new V2DBoundingBox(new BBox2());
		}

		public override V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			return GetBoundingBox(viewMan, viewMap);
		}

		public override Line2List GetLines() 
		{
			// we are outside the MM coordinates, we can not calculate this
			return null;
		}

		public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
		{
			throw new NotSupportedException();
		}

        /// <summary>
        /// Draws every node inside the clip box, or inside the viewport when there is no clip box.
        /// Columns are walked leftward from origin.x and then rightward from origin.x + stepX.
        /// Within a column, rows run downward from origin.y and then upward from origin.y + stepY,
        /// so each node in range is visited once.
        /// </summary>
        private void DrawGrid(ViewMap2D viewMap, Graphics graphics, Color color)
        {
            // Nothing is drawn while the application is printing.
            if (Application.IsPrinting)
            {
                return;
            }
            if (!Visible && !DrawSelectedOnly)
                return;
            using (GdiDrawing gdi = new GdiDrawing(graphics, 1, GdiDrawing.RGB((int)color.R, (int)color.G, (int)color.B)))
            {
                Vector2 corner1, corner2;
                if (viewMap.ClipBox != null)
                {
                    corner1 = viewMap.ClipBox.min;
                    corner2 = viewMap.ClipBox.max;
                }
                else
                {
                    viewMap.ViewPortViewManC(out corner1, out corner2);
                }
                Vector2 min = new Vector2(Util.Min(corner1.x, corner2.x), Util.Min(corner1.y, corner2.y));
                Vector2 max = new Vector2(Util.Max(corner1.x, corner2.x), Util.Max(corner1.y, corner2.y));
                // The area is widened by one step plus a small margin on every side, so nodes just
                // past the edges are still drawn.
                min.x -= stepX + .01;
                min.y -= stepY + .01;
                max.x += stepX + .01;
                max.y += stepY + .01;
                double width = Math.Abs(max.x - min.x), height = Math.Abs(max.y - min.y);
                Point minDC = viewMap.ViewManCtoDC(min), maxDC = viewMap.ViewManCtoDC(max);
                int pixelWidth = Math.Abs(maxDC.X - minDC.X), pixelHeight = Math.Abs(maxDC.Y - minDC.Y);
                double x = origin.x;
                int iterations;
                double y;
                // A zero-sized area leaves no spacing to compute, so nothing is drawn.
                if (width == 0 || height == 0)
                    return;
                // Pixel spacing is the pixel extent divided by the number of steps across the
                // area. Example: 100 units over 500 pixels with stepX 1 gives 500 / 100 = 5, below
                // minPixelDistance, so nothing is drawn; stepX 2 gives 10, and the grid is drawn.
                int stepPixelsX = Util.RoundToInt(pixelWidth / (width / stepX)), stepPixelsY = Util.RoundToInt(pixelHeight / (height / stepY));
                if (Math.Abs(stepPixelsX) < minPixelDistance || Math.Abs(stepPixelsY) < minPixelDistance)
                    return;
                // The leftward walk stops past min.x or after 10000 columns; columns right of
                // max.x are stepped over without drawing.
                for (iterations = 0; x >= min.x && iterations < 10000; iterations++)
                {
                    if (x <= max.x)
                    {
                        y = origin.y;
                        while (y >= min.y)
                        {
                            if (y <= max.y)
                            {
                                Point pt = viewMap.ViewManCtoDC(new Vector2(x, y));
                                // Each node is drawn as a horizontal line one pixel long, which
                                // shows as a dot.
                                gdi.DrawLine(pt.X, pt.Y, pt.X + 1, pt.Y);
                            }
                            y -= stepY;
                        }
                        // The upward run starts one step above origin.y, since the downward run
                        // already drew the node on origin.y.
                        y = origin.y + stepY;
                        for (int count = 0; y <= max.y && count < 10000; count++)
                        {
                            if (y >= min.y)
                            {
                                Point pt = viewMap.ViewManCtoDC(new Vector2(x, y));
                                gdi.DrawLine(pt.X, pt.Y, pt.X + 1, pt.Y);
                            }
                            y += stepY;
                        }
                    }
                    x -= stepX;
                }
                // The rightward walk starts one column past origin.x, which the leftward walk
                // already covered.
                x = origin.x + stepX;
                iterations = 0;
                while (x <= max.x && iterations < 10000)
                {
                    iterations++;
                    if (x >= min.x)
                    {
                        y = origin.y;
                        for (int count = 0; y >= min.y && count < 10000; count++)
                        {
                            if (y <= max.y)
                            {
                                Point pt = viewMap.ViewManCtoDC(new Vector2(x, y));
                                gdi.DrawLine(pt.X, pt.Y, pt.X + 1, pt.Y);
                            }
                            y -= stepY;
                        }

                        y = origin.y + stepY;
                        for (int count = 0; y <= max.y && count < 10000; count++)
                        {
                            if (y >= min.y)
                            {
                                Point pt = viewMap.ViewManCtoDC(new Vector2(x, y));
                                gdi.DrawLine(pt.X, pt.Y, pt.X + 1, pt.Y);
                            }
                            y += stepY;
                        }
                    }
                    x += stepX;
                }
            }
        }

		public override void Draw(ViewMap2D viewMap, Graphics graphics, V2DObjectDrawingFlags drawingFlags)
		{
			if (!Visible)
				return;

			// In selected-only mode the grid is drawn only when highlighted-only mode is also set
			// and the owner exists and is highlighted.
			if (DrawSelectedOnly && (!DrawHighlightedOnly || owner == null || !owner.IsHighlighted))
				return;

			// In highlighted-only mode a non-highlighted owner stops drawing; with no owner,
			// drawing goes ahead.
			if (DrawHighlightedOnly && owner != null && !owner.IsHighlighted)
				return;

            // colors
            Color markerColor = markerProperties.MarkerColor;
			// Highlighted replaces the marker colour, and Pale is applied after it, so with both
			// flags the dots take a pale version of the highlight colour.
			if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Highlighted))
				markerColor = DrawUtil.HighlightColor;

			if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Pale))
				markerColor = DrawUtil.PaleColorFrom(markerColor);
			DrawGrid(viewMap, graphics, markerColor);
		}

		/// <summary>
		/// Uses the selection colour from the settings unless DrawAlwaysNormal keeps the marker
		/// colour; DrawGrid repeats the visibility check itself.
		/// </summary>
		public override void DrawSelected(ViewMap2D viewMap, Graphics graphics)
		{
			if (!Visible && !DrawSelectedOnly)
				return;

			if (!DrawAlwaysNormal)
				DrawGrid(viewMap, graphics, Application.Settings.Selection.SelectionColor);
			else
			{
				Color markerColor = markerProperties.MarkerColor;

				DrawGrid(viewMap, graphics, markerColor);
			}
		}

		/// <summary>
		/// Writes the lattice node nearest to point into snapPoint when that node is no farther
		/// than distance; the comparison is inclusive. A null snapPoint still yields the true or
		/// false result.
		/// </summary>
		public override bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance)
		{
			// get the top and left
			if (viewMap == null || point == null)
				return false;

			Vector2 topLeft, bottomRight;
			viewMap.ViewPortViewManC(out topLeft, out bottomRight);

			// find point within a field of grid
			double w = Math.Abs(bottomRight.x - topLeft.x);
			double h = Math.Abs(bottomRight.y - topLeft.y);
			// viewMap.View must be a Form, since the explicit cast throws InvalidCastException
			// otherwise; its client size supplies the pixel extent for the density test.
			Rectangle client = ((System.Windows.Forms.Form)viewMap.View).ClientRectangle;
			int stepPixelsX = Util.RoundToInt(client.Width	/ (w / stepX));
			int stepPixelsY = Util.RoundToInt(client.Height	/ (h / stepY));

			// speed optimization: do not snap if the grid points are too dense
			if (Math.Abs(stepPixelsX) < minPixelDistance || Math.Abs(stepPixelsY) < minPixelDistance)
				return false;

			double x, y;
			// up and down hold half of stepX and half of stepY; a coordinate beyond the half-step
			// point of its cell snaps to that cell's far edge.
			double up		= stepX / 2;
			double down		= stepY / 2;

			bool found  = false;
			double fieldX = 0;
			double fieldY = 0;

			// traverse from the origin to the left
			for (x = origin.x; x >= topLeft.x; x -= stepX)
			{
				if (point.x <= x && point.x > x - stepX)
				{
              				if (point.x > x - up)
            					fieldX = x;
					else
						fieldX = x - stepX;

					// traverse from top down
					for (y = origin.y; y >= topLeft.y; y -= stepY)
					{
						if (point.y <= y && point.y > y - stepY)
						{
            						if (point.y > y - down)
            							fieldY = y;
							else
								fieldY = y - stepY;

							found = true;
							break;
						}
					}
                                        if (found)
						break;

					// traverse from bottom up
					for (y = origin.y; y <= bottomRight.y; y += stepY)
					{
						if (point.y >= y && point.y < y + stepY)
						{
            						if (point.y < y + down)
            							fieldY = y;
							else
								fieldY = y + stepY;

							found = true;
							break;
						}
					}
					if (found)
						break;
				}
			}

			// traverse from the origin to the right
			for (x = origin.x; x <= bottomRight.x; x += stepX)
			{
				if (point.x >= x && point.x < x + stepX)
				{
            					if (point.x < x + up)
            						fieldX = x;
					else
						fieldX = x + stepX;

					// traverse from top down
					for (y = origin.y; y >= topLeft.y; y -= stepY)
					{
						if (point.y <= y && point.y > y - stepY)
						{
            						if (point.y > y - down)
            							fieldY = y;
							else
								fieldY = y - stepY;

							found = true;
							break;
						}
					}
                                        if (found)
						break;

					// traverse from bottom up
					for (y = origin.y; y <= bottomRight.y; y += stepY)
					{
						if (point.y >= y && point.y < y + stepY)
						{
            						if (point.y < y + down)
            							fieldY = y;
							else
								fieldY = y + stepY;

							found = true;
							break;
						}
					}
					if (found)
						break;
				}
			}

			// found stays false when no cell within the viewport range holds the point, and
			// snapPoint is then left untouched.
			if (found)
			{
				Vector2 p = new Vector2(fieldX, fieldY);
				// In the example above, node (-10, 0) is 5 units from the point, so a distance of
				// 5 or more snaps and a smaller one returns false.
				if (distance >= point.GetDistanceTo(p))
				{
					if (snapPoint != null)
						snapPoint.CopyValuesFrom(p);
					return true;
				}
				return false;
			}

			return false;
		}

		public override bool SnapToLine(ViewMap2D viewMap, Vector2 point, Line2 snapLine, Vector2 snapPoint, double distance)
		{
			return false;
		}

		/// <summary>
		/// The incoming distance serves as the snap tolerance; on a hit it is replaced by the
		/// actual distance to the grid node.
		/// </summary>
		public override bool SelectByPoint(ViewMap2D viewMap, Vector2 point, ref double distance)
		{
			Vector2 snapPoint = new Vector2();
			double snapDistance = distance;
			bool snapped = SnapToPoint(viewMap, point, snapPoint, snapDistance);

			if (!snapped)
				return false;

			distance = point.GetDistanceTo(snapPoint);
			return true;
		}

		public override bool SelectByRect(ViewMap2D viewMap, BBox2 rect, ref double distance)
		{
			return false;
		}

		public override object Clone()
		{
			return new V2DGridRectangular(this);
		}

		//-------------------------------- Transformation ----------------------------------------
		public override void Transform(Matrix4 matrix)
		{
		}

		//-------------------------------- Serialization --------------------------
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// These keys must match those read by the serialization constructor.
			base.GetObjectData (info, context);

			info.AddValue("Gorigin",		origin);
			info.AddValue("GstepX",			stepX);
			info.AddValue("GstepY",			stepY);

			info.AddValue("MMarkProperties",markerProperties);
		}
	}
}
