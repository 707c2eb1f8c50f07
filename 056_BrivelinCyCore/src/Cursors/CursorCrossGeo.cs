namespace Torvolio.CyCore.Cursors
{
	using System.Drawing;
	using Torvolio.CyMath;
	using Torvolio.CyCore.Tools;

	/// <summary>
	/// Cross wire cursor that also shows an area (min, max in view coordinates of a 2D view,
	/// relative to the cursor point), e.g. the area to print.
	/// </summary>
	public class CursorCrossGeo : CursorStandard
	{
		protected Vector2 areaMin;
		protected Vector2 areaMax;

		public CursorCrossGeo (Tool tool, Vector2 min, Vector2 max): base (tool, CursorType.CrossWire) {
			this.areaMin = min;
			this.areaMax = max;
		}

		/// <summary>
		/// Draws the cross wire and, in 2D views, the area moved to the cursor point (plus the
		/// tool's toggle offset, as the tool places the area).
		/// </summary>
		public override void Draw (Graphics graphics, IViewMapGeo viewMap, Vector3 point) {
			base.Draw (graphics, viewMap, point);

			ViewMap2D viewMap2D = viewMap as ViewMap2D;
			if (viewMap2D == null)
				return;

			Vector3 wcPoint = this.Tool != null ? point + this.Tool.ToggleOffset : point;
			Vector2 dp = viewMap2D.WCtoViewManG (wcPoint);
			using (GdiXorDrawing gdixor = new GdiXorDrawing (graphics, this.lineWidth, this.lineColor)) {
				Point p1 = viewMap2D.ViewManCtoDC (this.areaMin + dp);
				Point p2 = viewMap2D.ViewManCtoDC (this.areaMax + dp);
				gdixor.DrawRectangle (p1, p2);
			}
		}
	}
}
