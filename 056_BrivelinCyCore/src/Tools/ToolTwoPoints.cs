using System;
using Torvolio.CyCore.Cursors;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that takes two points: the first is kept as startPoint, the second ends the tool.
	/// </summary>
	public class ToolTwoPoints : Tool, INextPointTool
	{
		/// <summary>
		/// The number of points taken so far.
		/// </summary>
		protected int count;
		protected Vector3 startPoint;
		protected Vector3List points;
		/// <summary>
		/// With freezeInput set the second point only fixes the direction of the input, and the
		/// length follows from a typed value or a further point (see the wall tool).
		/// </summary>
		protected bool freezeInput;
		/// <summary>
		/// The direction (plan) the input is held to, e.g. a reference line the next point is
		/// taken along; null while there is none.
		/// </summary>
		protected Vector2 inputDirection;
		/// <summary>
		/// While set, the cursor is not cleared from the views (e.g. while the next point is typed).
		/// </summary>
		protected bool leaveCursor;

		public ToolTwoPoints(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode)
			: this(doc, foil, undoText, cursor, exclusiveMode, false)
		{
		}

		public ToolTwoPoints(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, bool freezeInput)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
			this.count = 0;
			this.startPoint = new Vector3();
			this.points = new Vector3List();
			this.freezeInput = freezeInput;
		}

		public int Count
		{
			get { return this.count; }
			set { this.count = value; }
		}

		public bool FreezeInput
		{
			get { return this.freezeInput; }
		}

		public Vector2 InputDirection
		{
			get { return this.inputDirection; }
		}

		/// <summary>
		/// Leaves the point construction submenu out of the tool's context menu
		/// (ToolFlags.NoPointConstruction).
		/// </summary>
		protected bool disableCoordinateConstruction
		{
			get { return (this.flags & ToolFlags.NoPointConstruction) == ToolFlags.NoPointConstruction; }
			set { this.flags = value ? this.flags | ToolFlags.NoPointConstruction : this.flags & ~ToolFlags.NoPointConstruction; }
		}

		/// <summary>
		/// The point the segment being drawn starts at (a point that only gives a direction is not one); null
		/// before the first.
		/// </summary>
		public Vector3 PreviousPoint
		{
			get { return this.count > 0 ? this.startPoint : null; }
		}

		/// <summary>
		/// The distance (plan) of the cursor from the last point; 0 before the first.
		/// </summary>
		public double CurrentDistance
		{
			get
			{
				Vector3 previous = this.PreviousPoint;
				if (previous == null || this.currentPoint == null)
				{
					return 0.0;
				}
				double dx = this.currentPoint.x - previous.x;
				double dy = this.currentPoint.y - previous.y;
				return Math.Sqrt(dx * dx + dy * dy);
			}
		}

		/// <summary>
		/// The angle (radians, plan) of the line from the last point to the cursor; 0 before the
		/// first.
		/// </summary>
		public double CurrentAngle
		{
			get
			{
				Vector3 previous = this.PreviousPoint;
				if (previous == null || this.currentPoint == null)
				{
					return 0.0;
				}
				return Math.Atan2(this.currentPoint.y - previous.y, this.currentPoint.x - previous.x);
			}
		}

		public override void UpdateAllViews(ViewUpdateReason reason)
		{
			if (this.leaveCursor && reason == ViewUpdateReason.ClearCursor)
			{
				return;
			}
			base.UpdateAllViews(reason);
		}

		public Vector3 StartPoint
		{
			get { return this.startPoint; }
			set { this.startPoint = value; }
		}

		/// <summary>
		/// The step of the input: the number of points given so far.
		/// </summary>
		public int State
		{
			get { return this.count; }
		}

		public Vector3List Points
		{
			get { return this.points; }
		}

		/// <summary>
		/// Escape while a point is taken ends the input under way (a chain of segments ends there) and the tool
		/// goes on from its first point; Escape with no point taken ends the tool.
		/// </summary>
		public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			if (e.KeyCode == System.Windows.Forms.Keys.Escape && this.count > 0)
			{
				UpdateAllViews(ViewUpdateReason.ClearCursor);
				this.count = 0;
				return Result.GoOn;
			}
			return base.OnKeyDown(sender, e, viewMap);
		}

		public override Result MouseDownResult()
		{
			return this.count >= 2 ? Result.Done : Result.GoOn;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);
			this.count++;
			if (this.count == 1)
			{
				this.startPoint = new Vector3(this.lastTransferPoint);
			}

			this.points.Add(new Vector3(this.lastTransferPoint));
			return this.MouseDownResult();
		}
	}
}
