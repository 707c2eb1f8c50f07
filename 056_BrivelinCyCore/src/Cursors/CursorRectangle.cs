namespace Torvolio.CyCore.Cursors
{
	using System.Drawing;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CyCore.Tools;

	/// <summary>
	/// Cursor of the rectangle tools: the axis-parallel rectangle from the tool's first point to
	/// the current point at the first point's height; with a 3D cursor also the cross wire and the
	/// rectangle in the 3D views.
	/// </summary>
	public class CursorRectangle : Cursor
	{
		public CursorRectangle(Tool tool)
			: this(tool, false)
		{
		}

		public CursorRectangle(Tool tool, bool show3D)
			: base(tool)
		{
			if (show3D)
			{
				this.CreateDefaultCursor3D();
			}
		}

		/// <summary>
		/// Fits the drawn rectangle to the tool (nothing here; a tool's cursor may lift or move it).
		/// </summary>
		protected virtual void RestrictPoly(Poly3 poly, Tool theTool)
		{
		}

		/// <summary>
		/// The rectangle as a closed polygon; null without a rectangle tool or its first point.
		/// </summary>
		protected Poly3 GetCursorPoly(Vector3 point)
		{
			ToolRectangle rectTool = this.tool as ToolRectangle;
			if (rectTool == null || rectTool.Count == 0)
			{
				return null;
			}
			Vector3 first = rectTool.Points[0];
			Poly3 poly = new Poly3();
			poly.Points.Add(new Vector3(first.x, first.y, first.z));
			poly.Points.Add(new Vector3(point.x, first.y, first.z));
			poly.Points.Add(new Vector3(point.x, point.y, first.z));
			poly.Points.Add(new Vector3(first.x, point.y, first.z));
			poly.Closed = true;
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
			this.DrawCrosswire3D(point, null);
			Poly3 poly = this.GetCursorPoly(point);
			if (poly != null)
			{
				this.DrawPolygon3D(poly, null);
			}
			viewMap3D.AddVisuObject(this.visuObject);
		}
	}
}
