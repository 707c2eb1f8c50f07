namespace Torvolio.CyCore.Cursors
{
	using System.Drawing;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyVisu;

	/// <summary>
	/// Cursor of the polygon tools: the points taken so far with a rubber line to the current
	/// point; with a 3D cursor also the cross wire and the polygon (filled) in the 3D views.
	/// </summary>
	public class CursorPolygon : Cursor
	{
		public CursorPolygon(Tool tool)
			: this(tool, false)
		{
		}

		public CursorPolygon(Tool tool, bool show3D)
			: base(tool)
		{
			if (show3D)
			{
				this.CreateDefaultCursor3D();
			}
		}

		/// <summary>
		/// Fits the drawn polygon to the tool (nothing here; a tool's cursor may lift or move it).
		/// </summary>
		protected virtual void RestrictPoly(Poly3 poly, Tool theTool)
		{
		}

		/// <summary>
		/// The tool's points and the current point as one polyline; null without a polygon tool or
		/// points.
		/// </summary>
		protected virtual Poly3 GetCursorPoly(Vector3 point)
		{
			ToolPolygon polyTool = this.tool as ToolPolygon;
			if (polyTool == null || polyTool.Poly.PointCount == 0)
			{
				return null;
			}
			Poly3 poly = new Poly3(polyTool.Poly);
			poly.Closed = false;
			if (!poly.LastPoint.NearEqual(point))
			{
				poly.Points.Add(new Vector3(point));
			}
			this.RestrictPoly(poly, this.tool);
			return poly;
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			this.Lines3D.Clear();
			Poly3 poly = this.GetCursorPoly(point);
			if (poly != null)
			{
				this.Lines3DAddPoly(poly);
				// the lines are in world coordinates: drawn with zero offset
				this.DrawLines3D(graphics, viewMap, new Vector3());
			}
		}

		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			ViewMap3D viewMap3D = viewMap as ViewMap3D;
			if (viewMap3D == null || this.visuObject == null)
			{
				return;
			}
			this.visuObject.Lines3D.Clear();
			if (this.visuFaces != null)
			{
				this.visuFaces.ClearGeometry();
			}
			this.DrawCrosswire3D(point);
			Poly3 poly = this.GetCursorPoly(point);
			if (poly != null)
			{
				Vector3 normal = null;
				if (poly.PointCount >= 3)
				{
					Plane plane = poly.GetPolygonPlane();
					if (plane != null)
					{
						normal = plane.Normal;
					}
				}
				this.DrawPolygon3D(poly, normal ?? Vector3.unitZ);
			}
			viewMap3D.AddVisuObject(this.visuObject);
		}

		/// <summary>
		/// The cross wire in the default color.
		/// </summary>
		protected void DrawCrosswire3D(Vector3 point)
		{
			this.DrawCrosswire3D(point, null);
		}

		/// <summary>
		/// The polygon's edges in the default color; its faces (filled) turned to
		/// <paramref name="normal"/>: the points are reversed when the polygon's own normal points
		/// away from it.
		/// </summary>
		protected void DrawPolygon3D(Poly3 poly, Vector3 normal)
		{
			if (poly == null)
			{
				return;
			}
			Poly3 facing = poly;
			if (normal != null && poly.PointCount >= 3)
			{
				Plane plane = poly.GetPolygonPlane();
				if (plane != null && plane.Normal.DotProduct(normal) < 0)
				{
					facing = new Poly3(poly);
					facing.Points.Reverse();
				}
			}
			this.DrawPolygon3D(facing, (Color4)null);
		}
	}
}
