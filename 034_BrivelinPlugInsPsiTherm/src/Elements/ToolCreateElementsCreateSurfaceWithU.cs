using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Puts U-value sections on the surfaces of a detail: each surface (the edges of the material outline
	/// in one line) inside the picked polygon gets a U-value section across the material, standing for the
	/// surface's length; it cuts at the polygon's point picked on the surface.
	/// </summary>
	public class ToolCreateElementsCreateSurfaceWithU : ToolPolygon
	{
		public ToolCreateElementsCreateSurfaceWithU(Document doc, BFoil foil, string undoText, PolyType polyType)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable, polyType)
		{
			CreateDefaultCursor(false);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (result == Result.Done)
			{
				Create();
				return Result.GoOn;
			}
			return result;
		}

		public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			Result result = base.OnKeyDown(sender, e, viewMap);
			if (result == Result.Done && poly.PointCount >= MinimumPointCount)
			{
				Create();
				return Result.GoOn;
			}
			return result;
		}

		public override Result Finish(bool aborted)
		{
			Result result = base.Finish(aborted);
			if (!aborted && result == Result.Done)
			{
				Create();
				return Result.GoOn;
			}
			return result;
		}

		private void Create()
		{
			Poly2 area = new Poly2(poly);
			area.Closed = true;
			poly.Points.Clear();
			if (area.Points.Count < 3)
				return;
			ToolCreateElementsCreateSurface.CreateBoundaries(PsiDetailElement.Find(foil),
				delegate(Vector2 p) { return area.IsPointInside(p) || area.IsPointOnBorder(p, 1e-6); }, true, area);
		}
	}
}
