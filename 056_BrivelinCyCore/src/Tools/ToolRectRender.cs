using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Raytraces a part of a 3D view: two clicks give opposite corners of a rectangle; the view is
	/// raytraced with its camera and its raytrace settings, and the rectangle of the picture is
	/// shown in its place in the view (the next redraw of the view shows the view as before).
	/// </summary>
	public class ToolRectRender : ToolRectangle
	{
		private readonly Point[] pixelCorners = new Point[2];

		public ToolRectRender(Document doc, BFoil foil)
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
				RenderRectangle(this.currentViewMap as ViewMap3D);
			}
			return result;
		}

		private void RenderRectangle(ViewMap3D viewMap)
		{
			if (viewMap == null || viewMap.ViewForm == null)
			{
				return;
			}

			Size viewSize = viewMap.ViewForm.ClientSize;
			Rectangle section = Rectangle.FromLTRB(
				Math.Min(this.pixelCorners[0].X, this.pixelCorners[1].X),
				Math.Min(this.pixelCorners[0].Y, this.pixelCorners[1].Y),
				Math.Max(this.pixelCorners[0].X, this.pixelCorners[1].X),
				Math.Max(this.pixelCorners[0].Y, this.pixelCorners[1].Y));
			section.Intersect(new Rectangle(Point.Empty, viewSize));
			if (section.Width <= 0 || section.Height <= 0)
			{
				return;
			}

			using (Bitmap picture = viewMap.SavePicture(viewMap.Camera, viewSize.Width, viewSize.Height))
			{
				if (picture == null)
				{
					return;
				}
				using (Graphics graphics = viewMap.ViewForm.CreateGraphics())
				{
					graphics.DrawImage(picture, section, section, GraphicsUnit.Pixel);
				}
			}
		}
	}
}
