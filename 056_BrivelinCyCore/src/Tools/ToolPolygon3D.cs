using System;
using System.Windows.Forms;
using Torvolio.CyCore.Cursors;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A polygon tool whose points are taken in space (paths over the terrain, sweep paths). With
	/// <see cref="FreezeDirection"/> the input keeps the direction of the last leg
	/// (<see cref="RestrictedLine"/>).
	/// </summary>
	public class ToolPolygon3D : ToolPolygon
	{
		/// <summary>
		/// True: the current point is not snapped.
		/// </summary>
		protected bool suppressSnapping;

		/// <summary>
		/// True: the cursor stays drawn when a point is taken.
		/// </summary>
		protected bool leaveCursor;

		public ToolPolygon3D(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, PolyType polyType)
			: base(doc, foil, undoText, cursor, exclusiveMode, polyType)
		{
		}

		/// <summary>
		/// True: from the second point on the input keeps the direction of the last leg.
		/// </summary>
		public bool FreezeDirection { get; set; }

		/// <summary>
		/// The last leg (its two last points) while <see cref="FreezeDirection"/> is on; null before
		/// two points are taken.
		/// </summary>
		public Line3 RestrictedLine { get; protected set; }

		/// <summary>
		/// The length of the pieces a leg is split into when the input is ended by key (0: not split).
		/// </summary>
		public virtual double SegmentLength { get; set; }

		/// <summary>
		/// Sets the tool's cursor to a cross wire with a rubber line from the last point; with
		/// <paramref name="crossWireOnly"/> no rubber line is drawn.
		/// </summary>
		public override void CreateDefaultCursor(bool crossWireOnly)
		{
			this.cursor = new CursorStandard(this, crossWireOnly ? CursorStandard.CursorType.CrossWire : CursorStandard.CursorType.RubberLine);
		}

		/// <summary>
		/// Takes the point; with <see cref="FreezeDirection"/> the last leg becomes the restricted line.
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			int count = this.Poly.PointCount;
			this.RestrictedLine = this.FreezeDirection && count > 1 ? new Line3(this.Poly.Points[count - 2], this.Poly.Points[count - 1]) : null;
			if (!this.leaveCursor)
			{
				this.UpdateAllViews(ViewUpdateReason.ClearCursor);
			}
			return result;
		}

		/// <summary>
		/// With <see cref="suppressSnapping"/> the mouse point is taken as it is (constraints still act).
		/// </summary>
		public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			if (!this.suppressSnapping)
			{
				return base.OnMouseMove(sender, e, viewMap);
			}
			this.UpdateCurrentFields(viewMap, e.X, e.Y);
			this.lastSnapInfo = this.snapInfo;
			this.snapInfo = new SnapInfo();
			this.ToolConstraintStack.ConstrainPoint(this, ref this.currentPoint);
			Application.SetCurrentCoordinates(this.currentPoint);
			this.SetStatusbarText();
			if (this.currentPoint != this.lastCurrentPoint)
			{
				this.UpdateAllViews(ViewUpdateReason.ReplaceCursor);
			}
			return Result.GoOn;
		}
	}
}
