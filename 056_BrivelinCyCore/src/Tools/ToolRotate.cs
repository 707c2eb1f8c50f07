using System;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Rotates the selected objects about an axis of the world (x, y or z) through a centre: the
	/// centre is picked first, then (with a reference point) the direction the angle is measured
	/// from, then the point that gives the angle.
	/// </summary>
	public class ToolRotate : Tool
	{
		/// <summary>
		/// What the next point gives.
		/// </summary>
		public enum ToolState
		{
			Center,
			ReferenceDirection,
			Angle
		}

		private readonly Vector3 axis;
		private readonly bool withReferencePoint;
		private readonly BaseObjectCollList transformableObjects = new BaseObjectCollList();
		private ToolState state = ToolState.Center;
		private Vector3 startPoint;
		private Vector3 baseDirection;

		public ToolRotate(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode,
			Util.AxisType axisType, bool withReferencePoint)
			: base(doc, foil, undoText ?? ResourceHelper.GetString("ToolRotate.UndoText"), cursor, exclusiveMode)
		{
			this.withReferencePoint = withReferencePoint;
			this.restrictToWorkingPlane = false;
			switch (axisType)
			{
				case Util.AxisType.X:
					this.axis = new Vector3(1.0, 0.0, 0.0);
					break;
				case Util.AxisType.Y:
					this.axis = new Vector3(0.0, 1.0, 0.0);
					break;
				default:
					this.axis = new Vector3(0.0, 0.0, 1.0);
					break;
			}

			Modifications rotation = axisType == Util.AxisType.X ? Modifications.RotateX :
				axisType == Util.AxisType.Y ? Modifications.RotateY : Modifications.RotateZ;
			foreach (BaseObject baseObject in this.document.SelectedObjects)
			{
				if (baseObject.IsMutableBy(rotation))
				{
					this.transformableObjects.Add(baseObject);
				}
			}

			if (this.cursor == null)
			{
				this.cursor = new CursorRotate(this, this.transformableObjects, new Vector3());
			}
		}

		public ToolState State
		{
			get { return this.state; }
		}

		/// <summary>
		/// The centre of the rotation; null until it is picked.
		/// </summary>
		public Vector3 StartPoint
		{
			get { return this.startPoint; }
		}

		/// <summary>
		/// The axis of the rotation (a unit vector).
		/// </summary>
		public Vector3 Axis
		{
			get { return this.axis; }
		}

		/// <summary>
		/// The direction (a unit vector perpendicular to the axis) the angle is measured from.
		/// </summary>
		public Vector3 BaseAxis
		{
			get { return this.baseDirection != null ? new Vector3(this.baseDirection) : DefaultDirection(); }
		}

		public BaseObjectCollList TransformableObjects
		{
			get { return this.transformableObjects; }
		}

		/// <summary>
		/// The angle (radians) from the reference direction to the direction from the centre to
		/// the point, both seen along the axis; counter-clockwise is positive. 0 before the centre is known.
		/// </summary>
		public double CalculateAngle(Vector3 point)
		{
			if (this.startPoint == null || point == null)
			{
				return 0.0;
			}
			Vector3 direction = ProjectToPlane(point - this.startPoint);
			Vector3 reference = this.baseDirection ?? DefaultDirection();
			if (Util.NearZero(direction.Length) || Util.NearZero(reference.Length))
			{
				return 0.0;
			}
			direction.Normalize();
			double cos = reference.DotProduct(direction);
			double sin = reference.CrossProduct(direction).DotProduct(this.axis);
			return Math.Atan2(sin, cos);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			if (this.transformableObjects.Count == 0)
			{
				return Result.Done;
			}

			switch (this.state)
			{
				case ToolState.Center:
					this.startPoint = new Vector3(this.currentPoint);
					this.state = this.withReferencePoint ? ToolState.ReferenceDirection : ToolState.Angle;
					return Result.GoOn;

				case ToolState.ReferenceDirection:
					Vector3 direction = ProjectToPlane(this.currentPoint - this.startPoint);
					if (Util.NearZero(direction.Length))
					{
						// a point on the axis gives no direction: the next point is asked again
						return Result.GoOn;
					}
					direction.Normalize();
					this.baseDirection = direction;
					this.state = ToolState.Angle;
					return Result.GoOn;

				default:
					double angle = CalculateAngle(this.currentPoint);
					if (!Util.NearZero(angle))
					{
						this.document.RotateObjects(this.transformableObjects, this.startPoint, this.axis, -angle, true);
					}
					return Result.Done;
			}
		}

		/// <summary>
		/// The part of the vector perpendicular to the axis.
		/// </summary>
		private Vector3 ProjectToPlane(Vector3 v)
		{
			double along = v.DotProduct(this.axis);
			return new Vector3(v.x - this.axis.x * along, v.y - this.axis.y * along, v.z - this.axis.z * along);
		}

		/// <summary>
		/// The direction the angle is measured from without a reference point: x (y for the x axis).
		/// </summary>
		private Vector3 DefaultDirection()
		{
			return Math.Abs(this.axis.x) > 0.5 ? new Vector3(0.0, 1.0, 0.0) : new Vector3(1.0, 0.0, 0.0);
		}

		public override void SetStatusbarText()
		{
			try
			{
				Application.StatusbarText = string.Format(ResourceHelper.GetString("ToolRotate.StatusText"),
					Util.Round(CalculateAngle(this.currentPoint) * 180.0 / Math.PI, 2));
			}
			catch { }
		}
	}
}
