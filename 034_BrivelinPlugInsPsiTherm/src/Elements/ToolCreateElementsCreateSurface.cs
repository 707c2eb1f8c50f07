using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Puts boundary conditions on the surfaces of a detail: each edge of the material outline
	/// that lies in the picked rectangle gets a boundary of the free kind.
	/// </summary>
	public class ToolCreateElementsCreateSurface : ToolRectangle
	{
		public ToolCreateElementsCreateSurface(Document doc, BFoil foil, string undoText, int numberOfPoints, RectType rectType)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable, numberOfPoints, rectType)
		{
			CreateDefaultCursor(false);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (result != Result.Done)
				return result;
			BBox2 box = new BBox2();
			foreach (Vector3 p in points)
				box.AddPoint(new Vector2(p));
			points.Clear();
			CreateBoundaries(PsiDetailElement.Find(foil), delegate(Vector2 p) { return box.ContainsPoint(p); }, false);
			return Result.GoOn;
		}

		/// <summary>
		/// Gives each outline edge whose both ends the filter takes a free boundary, and with
		/// withUValue a U-value section of its length as well.
		/// </summary>
		internal static void CreateBoundaries(PsiDetailElement detail, Predicate<Vector2> inside, bool withUValue)
		{
			if (detail == null || detail.BoundContur == null)
				return;
			try
			{
				BoundaryPropertries props = Application.BaseProps.FindBaseProperties(typeof(BoundaryElement), 2, typeof(BoundaryPropertries)) as BoundaryPropertries;
				if (props == null)
					props = new BoundaryPropertries(typeof(BoundaryElement), 2, BoundaryType.free);
				Boundary4108Entry data = props.Data;
				foreach (Poly2Ex poly in detail.BoundContur.Copy())
				{
					foreach (Poly2 contour in poly.Contours)
					{
						int count = contour.Points.Count;
						for (int i = 0; i < count; i++)
						{
							Vector2 p1 = contour.Points[i];
							Vector2 p2 = contour.Points[(i + 1) % count];
							if (!inside(p1) || !inside(p2))
								continue;
							Poly2 edge = new Poly2();
							edge.AddPoint(new Vector2(p1));
							edge.AddPoint(new Vector2(p2));
							detail.CreateHeatBoundary(BoundaryType.free, edge, data.color, data.name2, data.psiTemp, data.psiRs, data.fTemp, data.fRs);
							if (withUValue)
								detail.CreateUValueSection(p1, p2, data.name2, p1.GetDistanceTo(p2), 1.0);
						}
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
			}
		}
	}
}
