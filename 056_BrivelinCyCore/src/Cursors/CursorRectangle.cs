namespace Torvolio.CyCore.Cursors
{
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CyCore.Tools;

	/// <summary>
	/// Cursor of the rectangle tools: the axis-parallel rectangle from the tool's first point to
	/// the current point at the first point's height; with a 3D cursor also the cross wire and the
	/// rectangle in the 3D views.
	/// </summary>
	public class CursorRectangle : CursorPolygon
	{
		public CursorRectangle(Tool tool)
			: this(tool, false)
		{
		}

		public CursorRectangle(Tool tool, bool show3D)
			: base(tool, show3D)
		{
		}

		/// <summary>
		/// The rectangle as a closed polygon; null without a rectangle tool or its first point.
		/// </summary>
		protected override Poly3 GetCursorPoly(Vector3 point)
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
	}
}
