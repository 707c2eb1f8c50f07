/*
 * Draws the standard cursor and, once the perpendicular tool has a line, the perpendicular from
 * the cursor point to that infinite line, with a square marking its foot, in XOR in device
 * coordinates.
 */
namespace Torvolio.CyCore.Cursors.PointConstruction
{
	using System;
	using System.Drawing;
	using Torvolio.CyCore.Tools.PointConstruction;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo3D;

	/// <summary>
	/// Cursor of the perpendicular point construction: the cross wire, and once the line is
	/// chosen, the perpendicular from the cursor to that line with its foot marked.
	/// </summary>
	public class CursorPerpendicularLinePoint : CursorStandard
	{
		private const int MarkerSize = 4;

		public CursorPerpendicularLinePoint(Tools.Tool tool, CursorType cursorType)
			: base(tool, cursorType)
		{
			cursorCrossWireAlways = true;
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			base.Draw(graphics, viewMap, point);

			ToolPerpendicularLinePoint perpendicular = this.tool as ToolPerpendicularLinePoint;
			// The constraint line wins over the snap line; with neither, only the base cursor is
			// drawn.
			Line3 line = perpendicular != null ? (perpendicular.ConstraintLine ?? perpendicular.SnapLine) : null;
			if (line == null || point == null)
			{
				return;
			}
			Vector3 direction = line.p2 - line.p1;
			double lengthSquared = direction.DotProduct(direction);
			// Coincident ends give no direction, and the projection would divide by about zero.
			if (Util.NearZero(lengthSquared))
			{
				return;
			}
			// t is not clamped, so the foot may lie beyond the ends: p1 (0,0,0), p2 (10,0,0),
			// point (3,4,0) give t = 30/100 = 0.3, foot (3,0,0).
			double t = (point - line.p1).DotProduct(direction) / lengthSquared;
			Vector3 foot = line.p1 + direction * t;

			Point pc = viewMap.WCtoDC(point);
			Point pf = viewMap.WCtoDC(foot);
			using (GdiXorDrawing gdixor = new GdiXorDrawing(graphics, this.lineWidth, this.lineColor))
			{
				gdixor.DrawLine(pc, pf);
				gdixor.DrawRectangle(new Point(pf.X - MarkerSize, pf.Y - MarkerSize), new Point(pf.X + MarkerSize, pf.Y + MarkerSize));
			}
		}
	}
}
