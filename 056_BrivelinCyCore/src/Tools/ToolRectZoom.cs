using System;
using System.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Zooms the view to a rectangle: two clicks give opposite corners, and the view the clicks
	/// were made in shows that rectangle (a 2D view in its drawing coordinates, a 3D view as the
	/// rectangle of pixels). Nothing in the document changes.
	/// </summary>
	public class ToolRectZoom : ToolRectangle
	{
		private readonly Point[] pixelCorners = new Point[2];

		public ToolRectZoom(Document doc, BFoil foil)
			: base(doc, foil, null, null, ExclusiveMode.Nestable, 2, RectType.Normal)
		{
			this.restrictToWorkingPlane = false;
			this.flags |= ToolFlags.NoPointConstruction;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			if (this.points.Count < this.pixelCorners.Length)
			{
				this.pixelCorners[this.points.Count] = this.currentPixPoint;
			}

			Result result = base.TransferPoint(point);
			if (result == Result.Done)
			{
				ZoomToCorners(this.currentViewMap as ViewMapGeo);
			}
			return result;
		}

		private void ZoomToCorners(ViewMapGeo viewMap)
		{
			if (viewMap == null)
			{
				return;
			}

			Point p1 = this.pixelCorners[0];
			Point p2 = this.pixelCorners[1];
			// a rectangle without width or height gives no zoom
			if (p1.X == p2.X || p1.Y == p2.Y)
			{
				return;
			}

			BBox2 zoomBox;
			ViewMap2D viewMap2D = viewMap as ViewMap2D;
			if (viewMap2D != null)
			{
				zoomBox = new BBox2(viewMap2D.DCtoViewManC(p1), viewMap2D.DCtoViewManC(p2));
			}
			else
			{
				zoomBox = new BBox2(Math.Min(p1.X, p2.X), Math.Min(p1.Y, p2.Y), Math.Max(p1.X, p2.X), Math.Max(p1.Y, p2.Y));
			}
			viewMap.ZoomRect(zoomBox);
		}
	}
}
