namespace Torvolio.CyCore.Cursors
{
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CyCore.Tools;

	/// <summary>
	/// Cursor of the circle tools: the circle the tool's points and the current point give
	/// (centre and radius, centre and diameter, or through three points), in the plane of the
	/// points; the cross wire only while no point is taken.
	/// </summary>
	public class CursorCircle : CursorPolygon
	{
		private const int Segments = 72;

		public CursorCircle(Tool tool)
			: base(tool)
		{
		}

		/// <summary>
		/// The circle as a closed polygon; null without a circle tool or points, or when the
		/// points give no circle.
		/// </summary>
		protected override Poly3 GetCursorPoly(Vector3 point)
		{
			ToolCircle circleTool = this.tool as ToolCircle;
			if (circleTool == null || circleTool.Points.Count == 0)
			{
				return null;
			}
			Vector3 first = circleTool.Points[0];
			Vector3 center;
			double radius;
			if ((circleTool.Type == ToolCircle.CircleType.ThreePointsToCircle || circleTool.Type == ToolCircle.CircleType.Radius3Points) && circleTool.Points.Count >= 2)
			{
				Vector3 second = circleTool.Points[1];
				Vector2 c = ToolCircle.GetCenterFromThreePoints(new Vector2(first.x, first.y), new Vector2(second.x, second.y), new Vector2(point.x, point.y));
				if (c == null)
				{
					return null;
				}
				center = new Vector3(c.x, c.y, first.z);
			}
			else if (circleTool.Type == ToolCircle.CircleType.CenterDiameter || circleTool.Type == ToolCircle.CircleType.ThreePointsToCircle
				|| circleTool.Type == ToolCircle.CircleType.Diameter2Points || circleTool.Type == ToolCircle.CircleType.Radius3Points)
			{
				center = new Vector3((first.x + point.x) / 2.0, (first.y + point.y) / 2.0, first.z);
			}
			else
			{
				center = new Vector3(first.x, first.y, first.z);
			}
			double dx = point.x - center.x;
			double dy = point.y - center.y;
			radius = System.Math.Sqrt(dx * dx + dy * dy);
			if (radius <= 0.0)
			{
				return null;
			}
			Poly3 circle = new Poly3();
			for (int i = 0; i < Segments; i++)
			{
				double a = 2.0 * System.Math.PI * i / Segments;
				circle.Points.Add(new Vector3(center.x + radius * System.Math.Cos(a), center.y + radius * System.Math.Sin(a), center.z));
			}
			circle.Closed = true;
			return circle;
		}
	}
}
