using System;
using Torvolio.CyCore.Cursors;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that takes the corner points of a rectangle: two opposite corners, or with three
	/// points a rotated rectangle (first edge, then its width).
	/// </summary>
	public class ToolRectangle : Tool
	{
		public enum RectType
		{
			Unconstrained,
			Normal,
			Corners,
			Rectangle,
			Rectangle2Point,
			Rotated,
			rtCenterSize,
			tConvex,
			Horizontal,
			// named by the tools of the parts, each its own
			Edge,
			Rectangular,
			RectTwoPoints,
			Standard,
			TwoPoint,
			// named by the 2D graphics tools and cursor, ceilings and foundations;
			// each has its own value
			MIDDLE,
			LOWERRIGHTUPPERLEFT,
			TwoPoints,
			ThreePoints,
			Diagonal,
			Coord,
			Free
		}

		protected Vector3List points;
		protected int numberOfPoints;
		protected RectType rectType;

		public ToolRectangle(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, RectType rectType)
			: this(doc, foil, undoText, cursor, exclusiveMode, 2, rectType)
		{
		}

		public ToolRectangle(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, int numberOfPoints, RectType rectType)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
			this.points = new Vector3List();
			this.numberOfPoints = numberOfPoints;
			this.rectType = rectType;
		}

		public Vector3List Points
		{
			get { return this.points; }
		}

		/// <summary>
		/// The number of points taken; set lower to drop the last points (0: start over).
		/// </summary>
		public int Count
		{
			get { return this.points.Count; }
			set
			{
				while (this.points.Count > Math.Max(0, value))
				{
					this.points.RemoveAt(this.points.Count - 1);
				}
			}
		}

		/// <summary>
		/// Sets the tool's standard cursor: the cross wire only, or with the rectangle to the last point.
		/// </summary>
		public virtual void CreateDefaultCursor(bool crossWireOnly)
		{
			this.cursor = new CursorStandard(this, crossWireOnly ? CursorStandard.CursorType.CrossWire : CursorStandard.CursorType.Rectangle);
		}

		public RectType Type
		{
			get { return this.rectType; }
		}

		public override Result MouseDownResult()
		{
			return this.points.Count >= this.numberOfPoints ? Result.Done : Result.GoOn;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);
			this.points.Add(new Vector3(this.lastTransferPoint));
			return this.MouseDownResult();
		}
	}
}
