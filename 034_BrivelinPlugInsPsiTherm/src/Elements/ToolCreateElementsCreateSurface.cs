using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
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
		/// Gives each surface (outline edges in one line) whose ends the filter takes a free boundary,
		/// or with withUValue a U-value section across the material standing for the surface's length,
		/// cutting where one of the picked points lies on the surface.
		/// </summary>
		internal static void CreateBoundaries(PsiDetailElement detail, Predicate<Vector2> inside, bool withUValue, Poly2 picked = null)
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
						// The outline is split where a material meets it: the edges in one line, from a
						// corner on, make one surface.
						int count = contour.Points.Count;
						int first = 0;
						while (first < count - 1 && InLine(contour, first))
							first++;
						for (int k = 0; k < count; k++)
						{
							Vector2 p1 = contour.Points[(first + k) % count];
							Vector2 p2 = contour.Points[(first + k + 1) % count];
							if (!inside(p1) || !inside(p2))
								continue;
							while (k + 1 < count && InLine(contour, (first + k + 1) % count) && inside(contour.Points[(first + k + 2) % count]))
							{
								k++;
								p2 = contour.Points[(first + k + 1) % count];
							}
							if (withUValue)
							{
								// The section cuts across the material from where the user picked on the
								// surface (without a pick between its ends: its middle) to the far surface (its
								// layers give the U-value); it stands for the surface's length.
								Vector2 start = (p1 + p2) * 0.5;
								if (picked != null)
									foreach (Vector2 pick in picked.Points)
										if (Vector2.IsPointOnLine(pick, p1, p2, 1e-6) && pick.GetDistanceTo(p1) > 1e-6 && pick.GetDistanceTo(p2) > 1e-6)
											start = pick;
								Vector2 end = FarSurface(detail.BoundContur, start, p2 - p1);
								if (end != null)
									detail.CreateUValueSection(start, end, data.name2, p1.GetDistanceTo(p2), 1.0);
								continue;
							}
							Poly2 edge = new Poly2();
							edge.AddPoint(new Vector2(p1));
							edge.AddPoint(new Vector2(p2));
							detail.CreateHeatBoundary(BoundaryType.free, edge, data.color, data.name2, data.psiTemp, data.psiRs, data.fTemp, data.fRs);
						}
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>Whether the outline's point j lies on the line between its neighbours, apart from both.</summary>
		private static bool InLine(Poly2 contour, int j)
		{
			int count = contour.Points.Count;
			Vector2 p = contour.Points[j], a = contour.Points[(j + count - 1) % count], b = contour.Points[(j + 1) % count];
			return Vector2.IsPointOnLine(p, a, b, 1e-6) && p.GetDistanceTo(a) > 1e-6 && p.GetDistanceTo(b) > 1e-6;
		}

		/// <summary>
		/// The first point of the outline met going from a point of an edge square to the edge
		/// into the material, or null.
		/// </summary>
		private static Vector2 FarSurface(Poly2ExList outline, Vector2 start, Vector2 edgeDirection)
		{
			Vector2 d = edgeDirection.Normalized();
			Vector2 normal = new Vector2(-d.y, d.x);
			foreach (double side in new double[] { 1.0, -1.0 })
			{
				Vector2 n = normal * side;
				double nearest = double.MaxValue;
				foreach (Poly2Ex poly in outline)
					foreach (Poly2 contour in poly.Contours)
						for (int i = 0; i < contour.Points.Count; i++)
						{
							Vector2 a = contour.Points[i];
							Vector2 ab = contour.Points[(i + 1) % contour.Points.Count] - a;
							double det = ab.x * n.y - ab.y * n.x;
							if (Math.Abs(det) < 1e-12)
								continue;
							Vector2 sa = a - start;
							double t = (ab.x * sa.y - ab.y * sa.x) / det;
							double u = (n.x * sa.y - n.y * sa.x) / det;
							if (t > 1e-6 && t < nearest && u >= -1e-9 && u <= 1 + 1e-9)
								nearest = t;
						}
				if (nearest == double.MaxValue)
					continue;
				Vector2 middle = start + n * (nearest / 2);
				foreach (Poly2Ex poly in outline)
					if (poly.IsPointInside(middle))
						return start + n * nearest;
			}
			return null;
		}
	}
}
