/*
 * A cursor for the parallel tools that draws the base cursor, a preview of the parallel geometry
 * and a crosshair. It works only in 2D views. For PolyToolParallel, it draws the parallel
 * polyline's edges once the source poly has points. For LineToolParallel, it draws the parallel
 * line once a point has been placed. The crosshair is 20 pixels wide and tall around the cursor.
 */
using Torvolio.CyCore.Cursors;
using System.Drawing;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;

namespace Torvolio.PlugIns.Graphics2D
{
	/// <summary>
 	/// cursor for ToolParallel
	/// </summary>
	public class CursorParallel : Cursor
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="tool">Tool this Cursor is for</param>
		public CursorParallel(Tool tool) : base(tool)
		{}

		/// <summary>
		/// Draws the parallel preview and a crosshair
		/// </summary>
		/// <param name="graphics">Graphics to draw</param>
		/// <param name="viewMap">CurrentViewMap</param>
		/// <param name="point">View spec. current point</param>
		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			base.Draw(graphics, viewMap, point);

			var viewMan2D = viewMap.ViewMan as ViewMan2D;

			// Outside 2D views, only the base cursor is drawn and no crosshair appears.
			if(viewMan2D == null)
				return;
			
			Point screenPoint = viewMap.WCtoDC(point);

			PolyToolParallel polyToolParallel = Tool as PolyToolParallel;
			// Drawn with DrawViewManLines2D and a zero offset, outside the XOR block that uses
			// lineWidth and lineColor.
			if(polyToolParallel != null && polyToolParallel.Poly.PointCount > 0)
				DrawViewManLines2D(graphics, viewMap, Vector3.zeroVector, polyToolParallel.ParallelPoly.GetEdges());

			using(Cursor.GdiXorDrawing cursor = new Cursor.GdiXorDrawing(graphics, this.lineWidth, this.lineColor))
			{
				LineToolParallel lineToolParallel = Tool as LineToolParallel;
				if(lineToolParallel != null && lineToolParallel.Count > 0)
				{
					// ParallelLine is in view-manager coordinates, so it is converted to world
					// coordinates and then to device coordinates.
					Line3 parallelLine = viewMan2D.ViewManCtoWC(new Line3(lineToolParallel.ParallelLine));
					Point p1 = viewMap.WCtoDC(parallelLine.p1);
					Point p2 = viewMap.WCtoDC(parallelLine.p2);
					cursor.DrawLine(p1, p2);
				}

				// The vertical arm is drawn first. The same two Point values are then moved for
				// the horizontal arm, 10 pixels on each side.
				Point left = new Point(screenPoint.X, screenPoint.Y - 10);
				Point right = new Point(screenPoint.X, screenPoint.Y + 10);
				cursor.DrawLine(left, right);
				left.X = screenPoint.X - 10;
				left.Y = screenPoint.Y;
				right.X = screenPoint.X + 10;
				right.Y = screenPoint.Y;
				cursor.DrawLine(left, right);
			}			
		}
	}
}
