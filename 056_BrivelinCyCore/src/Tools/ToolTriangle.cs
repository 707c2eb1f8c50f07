using System;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that takes a triangle: the two ends of its base and, for an isosceles triangle, a
	/// third point whose distance from the base line is the height (the apex lies above the base's
	/// middle); an equilateral triangle is done with its base. The triangle lies in the plane of the
	/// view the base was taken in.
	/// </summary>
	public class ToolTriangle : ToolNPoints
	{
		protected TriangleType triangleType;

		public ToolTriangle(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, TriangleType triangleType)
			: base(doc, foil, undoText, cursor, exclusiveMode, triangleType == TriangleType.EQUILATERAL ? 2 : 3)
		{
			this.triangleType = triangleType;
		}

		public TriangleType Type
		{
			get { return this.triangleType; }
		}

		/// <summary>
		/// Sets the tool's cursor to a cross wire with a rubber line from the last point; with
		/// <paramref name="crossWireOnly"/> no rubber line is drawn.
		/// </summary>
		public virtual void CreateDefaultCursor(bool crossWireOnly)
		{
			this.cursor = new CursorStandard(this, crossWireOnly ? CursorStandard.CursorType.CrossWire : CursorStandard.CursorType.RubberLine);
		}

		/// <summary>
		/// The closed triangle of the points taken (the current point standing in for the one not
		/// taken yet); null while the base is not known.
		/// </summary>
		public Poly3 Triangle
		{
			get
			{
				if (this.points.Count < 1)
					return null;
				Vector3 p1 = this.points[0];
				Vector3 p2 = this.points.Count > 1 ? this.points[1] : this.currentPoint;
				if (p2 == null)
					return null;
				Vector3 baseLine = p2 - p1;
				double baseLength = baseLine.Length;
				if (Util.NearZero(baseLength))
					return null;

				Vector3 normal = ViewNormal();
				Vector3 up = normal.CrossProduct(baseLine);
				up.Normalize();
				Vector3 middle = p1.MidPoint(p2);
				double height;
				if (this.triangleType == TriangleType.EQUILATERAL)
				{
					height = baseLength * Math.Sqrt(3.0) / 2.0;
				}
				else
				{
					Vector3 p3 = this.points.Count > 2 ? this.points[2] : this.currentPoint;
					if (p3 == null || this.points.Count < 2)
						return null;
					// signed distance of the third point from the base line, in the view plane
					height = (p3 - p1) * up;
				}
				if (Util.NearZero(height))
					return null;

				Poly3 poly = new Poly3();
				poly.Points.Add(new Vector3(p1));
				poly.Points.Add(new Vector3(p2));
				poly.Points.Add(middle + up * height);
				poly.Closed = true;
				return poly;
			}
		}

		protected override Result TransferPoint(Vector3 point)
		{
			// a new triangle begins once the last one was made (the count was set back)
			if (this.count == 0)
				this.points.Clear();
			return Completed(base.TransferPoint(point));
		}

		public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			return Completed(base.OnKeyDown(sender, e, viewMap));
		}

		public override Result Finish(bool aborted)
		{
			return Completed(base.Finish(aborted));
		}

		/// <summary>
		/// A complete triangle (the last point, Enter, Finish) is answered as Success, the name the
		/// triangle tools take it under; Enter or Finish with no triangle begun ends the tool.
		/// </summary>
		private Result Completed(Result result)
		{
			return result == Result.Done && this.count > 0 && this.Triangle != null ? Result.Success : result;
		}

		/// <summary>
		/// The normal of the plane of the view the tool started in; the z axis outside 2D views.
		/// </summary>
		private Vector3 ViewNormal()
		{
			IViewMap viewMap = this.startViewMap ?? this.currentViewMap;
			ViewMan2D viewMan = viewMap != null ? viewMap.ViewMan as ViewMan2D : null;
			return viewMan != null ? new Vector3(viewMan.Transform.ZAxis) : new Vector3(0.0, 0.0, 1.0);
		}
	}
}
