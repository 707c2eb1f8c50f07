using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Draws a heat boundary of the given kind along the outline of the detail: a line (2 points)
	/// or a polyline; its first segment is fitted onto the outline edge it lies on. The boundary
	/// condition comes from the registered properties of the kind.
	/// </summary>
	public class ToolBoundaryNPts : ToolPolygon
	{
		/// <summary>
		/// How far [m] a boundary may lie off the outline edge it is fitted to.
		/// </summary>
		private const double EdgeTolerance = 0.005;

		private readonly BoundaryType boundaryType;
		private readonly int maxPoints;

		public ToolBoundaryNPts(Document doc, BFoil foil, string undoText, PolyType polyType, BoundaryType boundaryType, int maxPoints)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable, polyType)
		{
			this.boundaryType = boundaryType;
			this.maxPoints = Math.Max(2, maxPoints);
			CreateDefaultCursor(false);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (result == Result.GoOn && Count >= maxPoints)
			{
				CreateBoundary();
			}
			return result;
		}

		public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			Result result = base.OnKeyDown(sender, e, viewMap);
			if (result == Result.Done && poly.PointCount >= MinimumPointCount)
			{
				CreateBoundary();
				return Result.GoOn;
			}
			return result;
		}

		public override Result Finish(bool aborted)
		{
			Result result = base.Finish(aborted);
			if (!aborted && result == Result.Done)
			{
				CreateBoundary();
				return Result.GoOn;
			}
			return result;
		}

		/// <summary>
		/// Inserts the boundary into the detail of the foil and starts the next one.
		/// </summary>
		private void CreateBoundary()
		{
			try
			{
				PsiDetailElement detail = PsiDetailElement.Find(Foil);
				if (detail == null || poly.PointCount < 2)
					return;
				int index = boundaryType == BoundaryType.inside ? 0 : (boundaryType == BoundaryType.outside ? 1 : 2);
				BoundaryPropertries props = Application.BaseProps.FindBaseProperties(typeof(BoundaryElement), index, typeof(BoundaryPropertries)) as BoundaryPropertries;
				if (props == null)
					props = new BoundaryPropertries(typeof(BoundaryElement), index, boundaryType);
				Boundary4108Entry data = props.Data;
				detail.CreateHeatBoundary(boundaryType, new Poly2(poly), data.color, data.name2, data.psiTemp, data.psiRs, data.fTemp, data.fRs);
			}
			catch (Exception ex)
			{
				Torvolio.PrilaZo.Logging.Log(this, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
			}
			finally
			{
				poly.Points.Clear();
			}
		}

		/// <summary>
		/// The edge of the detail's material outline that the segment start-end lies on (both
		/// ends within the tolerance); of several, the one nearest to the segment. Null if none.
		/// </summary>
		public static Line2 GetBoundaryLine(PsiDetailElement detail, Vector2 start, Vector2 end)
		{
			if (detail == null || detail.BoundContur == null)
				return null;
			Line2 best = null;
			double bestDistance = EdgeTolerance;
			foreach (Poly2Ex poly in detail.BoundContur)
			{
				foreach (Poly2 contour in poly.Contours)
				{
					int count = contour.Points.Count;
					for (int i = 0; i < count; i++)
					{
						Line2 edge = new Line2(contour.Points[i], contour.Points[(i + 1) % count]);
						if (edge.Length <= 0.0)
							continue;
						double distance = Math.Max(Math.Abs(edge.GetDistanceTo(start)), Math.Abs(edge.GetDistanceTo(end)));
						if (distance <= bestDistance && edge.OnLineSegment(edge.PerpendicularPoint(start), EdgeTolerance))
						{
							bestDistance = distance;
							best = edge;
						}
					}
				}
			}
			return best;
		}

		/// <summary>
		/// Moves the first two points of the boundary (start and end) onto the outline edge.
		/// </summary>
		public static void AdjustBoundaryPolygon(Vector2 start, Vector2 end, Poly3 polygon, Line2 line)
		{
			if (line == null || polygon == null || polygon.Points.Count < 2)
				return;
			Vector2 p1 = line.PerpendicularPoint(start);
			Vector2 p2 = line.PerpendicularPoint(end);
			polygon.Points[0].x = p1.x;
			polygon.Points[0].y = p1.y;
			polygon.Points[1].x = p2.x;
			polygon.Points[1].y = p2.y;
		}
	}
}
