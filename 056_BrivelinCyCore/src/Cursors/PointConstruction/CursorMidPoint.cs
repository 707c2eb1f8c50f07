namespace Torvolio.CyCore.Cursors.PointConstruction
{
	using System;
	using System.Drawing;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyMath;

	/// <summary>
	/// Cursor of the mid point construction: the rubber line from the first point to the cursor
	/// (from the standard cursor) and a small circle at its middle, the point that will be taken.
	/// </summary>
	public class CursorMidPoint : CursorStandard
	{
		private const int MarkerRadius = 4;

		public CursorMidPoint(Tool tool, CursorType cursorType)
			: base(tool, cursorType)
		{
			cursorCrossWireAlways = true;
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			base.Draw(graphics, viewMap, point);

			ToolTwoPoints twoPoints = this.tool as ToolTwoPoints;
			if (twoPoints == null || twoPoints.Count < 1 || point == null)
			{
				return;
			}
			Point mid = viewMap.WCtoDC(twoPoints.StartPoint.MidPoint(point));
			using (GdiXorDrawing gdixor = new GdiXorDrawing(graphics, this.lineWidth, this.lineColor))
			{
				gdixor.DrawEllipse(new Point(mid.X - MarkerRadius, mid.Y - MarkerRadius), new Point(mid.X + MarkerRadius, mid.Y + MarkerRadius));
			}
		}
	}
}
