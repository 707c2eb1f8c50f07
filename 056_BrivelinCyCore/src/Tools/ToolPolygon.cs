using System;
using System.Windows.Forms;
using Torvolio.CyCore.Cursors;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that takes the points of a polyline or polygon (<see cref="Poly"/>). The input ends
	/// with Enter or a double click, or - for a closed kind - with a click on the first point.
	/// </summary>
	public class ToolPolygon : Tool
	{
		public enum PolyType
		{
			Open,
			Polyline,
			Polygon,
			Closed,
			Concave,
			Spline,
			// named by the tools of the parts, each its own
			CatmullRoomSpline,
			Line,
			Linestrip,
			NotClosed,
			OpenPoly,
			POLY,
			ptPolygon,
			Whole,
			Contour, Endless, Poly, tClosedPolyline, Lines, Rect, open, Opened, Filled, Regular, Half,
			// named by the free solid tool (068 SolidToolFree.cs) for a closed outline (OpenPoly otherwise), its own
			ClosedPoly
		}

		protected Poly3 poly;
		protected PolyType polyType;

		public ToolPolygon(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, PolyType polyType)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
			this.polyType = polyType;
			this.poly = new Poly3();
			this.poly.Closed = this.IsClosedType;
			this.flags |= ToolFlags.DoneByEnter;
		}

		/// <summary>
		/// The points taken so far.
		/// </summary>
		public Poly3 Poly
		{
			get { return this.poly; }
		}

		/// <summary>
		/// Sets the tool's standard cursor: the cross wire only, or with the rubber line to the last point.
		/// </summary>
		public virtual void CreateDefaultCursor(bool crossWireOnly)
		{
			this.cursor = new CursorStandard(this, crossWireOnly ? CursorStandard.CursorType.CrossWire : CursorStandard.CursorType.RubberLine);
		}

		/// <summary>
		/// The number of points taken so far.
		/// </summary>
		public int Count
		{
			get { return this.poly.PointCount; }
		}

		public PolyType Type
		{
			get { return this.polyType; }
		}

		/// <summary>
		/// The first point taken; null before any.
		/// </summary>
		public Vector3 StartPoint
		{
			get { return this.poly.PointCount > 0 ? this.poly.Points[0] : null; }
		}

		protected bool IsClosedType
		{
			get
			{
				switch (this.polyType)
				{
					case PolyType.Polygon: case PolyType.Closed: case PolyType.Concave:
					case PolyType.Contour: case PolyType.Endless: case PolyType.Poly: case PolyType.tClosedPolyline:
					case PolyType.Rect: case PolyType.Regular:
					case PolyType.ClosedPoly:
						return true;
					default:
						return false;
				}
			}
		}

		/// <summary>
		/// The fewest points the kind needs: three for a closed kind, two else.
		/// </summary>
		protected int MinimumPointCount
		{
			get { return this.IsClosedType ? 3 : 2; }
		}

		/// <summary>
		/// A click finishes the polygon only when it closed a closed kind (the last point taken
		/// lies on the first one).
		/// </summary>
		public override Result MouseDownResult()
		{
			if (this.IsClosedType && this.poly.PointCount >= this.MinimumPointCount && this.lastTransferPoint != null
				&& this.lastTransferPoint.Equals(this.poly.Points[0]))
			{
				return Result.Done;
			}
			return Result.GoOn;
		}

		/// <summary>
		/// Adds the point; a click on the first point closes a closed kind and ends the input, one on the
		/// last point taken is dropped (as the measure tool drops a repeated point).
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);
			Vector3 newPoint = new Vector3(this.lastTransferPoint);
			if (this.IsClosedType && this.poly.PointCount >= this.MinimumPointCount && newPoint.Equals(this.poly.Points[0]))
			{
				return Result.Done;
			}

			// a point on the last one taken (clicked twice) adds no edge of no length
			if (this.poly.PointCount > 0 && newPoint.NearEqual(this.poly.Points[this.poly.PointCount - 1]))
			{
				return Result.GoOn;
			}

			this.poly.Points.Add(newPoint);
			return Result.GoOn;
		}

		/// <summary>
		/// Done when enough points were taken, else aborted.
		/// </summary>
		public override Result Finish(bool aborted)
		{
			if (!aborted && this.poly.PointCount >= this.MinimumPointCount)
			{
				this.poly.Closed = this.IsClosedType;
				return Result.Done;
			}

			return Result.Abort;
		}

		/// <summary>
		/// Enter ends the input as <see cref="Finish"/> does: with too few points taken (none after a
		/// polygon closed by a click on its first point) it aborts.
		/// </summary>
		public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			Result result = base.OnKeyDown(sender, e, viewMap);
			return result == Result.Done && this.poly.PointCount < this.MinimumPointCount ? Result.Abort : result;
		}

		public override Result OnDoubleClick(object sender, EventArgs e, IViewMapGeo viewMap)
		{
			return this.Finish(false);
		}
	}
}
