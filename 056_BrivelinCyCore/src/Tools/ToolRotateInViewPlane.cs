using System;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Rotates the selected objects in the plane of a 2D view, about the view's normal: the centre
	/// is picked first, then (with a reference point) the direction the angle is measured from,
	/// then the point that gives the angle. Points are taken in the view the tool started in.
	/// </summary>
	public class ToolRotateInViewPlane : Tool
	{
		public enum ToolState
		{
			Center,
			ReferenceDirection,
			Angle
		}

		private readonly IView view;
		private readonly bool withReferencePoint;
		private readonly BaseObjectCollList transformableObjects = new BaseObjectCollList();
		private ToolState state = ToolState.Center;
		private Vector2 startPoint2D;
		private Vector2 baseAxis2D = new Vector2(1.0, 0.0);

		public ToolRotateInViewPlane(Document doc, BFoil foil, IView view, bool withReferencePoint)
			: base(doc, foil, ResourceHelper.GetString("ToolRotate.UndoText"), null, Tool.ExclusiveMode.Exclusive)
		{
			this.view = view;
			this.withReferencePoint = withReferencePoint;
			this.restrictToWorkingPlane = false;
			this.restrictToStartViewMap = true;
			foreach (BaseObject baseObject in this.document.SelectedObjects)
			{
				if (baseObject.IsMutableBy(Modifications.RotateInViewPlane) || baseObject.IsMutableBy(Modifications.RotateZ))
				{
					this.transformableObjects.Add(baseObject);
				}
			}
			this.cursor = new CursorRotateInViewPlane(this);
		}

		public ToolState State
		{
			get { return this.state; }
		}

		/// <summary>
		/// The centre of the rotation in view coordinates; null until it is picked.
		/// </summary>
		public Vector2 StartPoint2D
		{
			get { return this.startPoint2D; }
		}

		/// <summary>
		/// The direction (view coordinates, unit length) the angle is measured from.
		/// </summary>
		public Vector2 BaseAxis2D
		{
			get { return this.baseAxis2D; }
		}

		public BaseObjectCollList TransformableObjects
		{
			get { return this.transformableObjects; }
		}

		private ViewMan2D ViewMan
		{
			get
			{
				IViewMap viewMap = this.view != null ? this.view.ViewMap : this.startViewMap;
				return viewMap != null ? viewMap.ViewMan as ViewMan2D : null;
			}
		}

		private Vector2 ToView(Vector3 point)
		{
			ViewMan2D viewMan = this.ViewMan;
			return viewMan != null ? new Vector2(viewMan.WCtoViewManC(point)) : new Vector2(point.x, point.y);
		}

		/// <summary>
		/// The angle (radians) in the view plane from <see cref="BaseAxis2D"/> to the direction from
		/// the centre to the point; counter-clockwise is positive. 0 before the centre is known.
		/// </summary>
		public double CalculateAngle(Vector3 point)
		{
			if (this.startPoint2D == null || point == null)
			{
				return 0.0;
			}
			Vector2 p = ToView(point);
			double dx = p.x - this.startPoint2D.x;
			double dy = p.y - this.startPoint2D.y;
			if (Util.NearZero(dx) && Util.NearZero(dy))
			{
				return 0.0;
			}
			double cos = this.baseAxis2D.x * dx + this.baseAxis2D.y * dy;
			double sin = this.baseAxis2D.x * dy - this.baseAxis2D.y * dx;
			return Math.Atan2(sin, cos);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			if (this.transformableObjects.Count == 0 || this.ViewMan == null)
			{
				return Result.Done;
			}

			switch (this.state)
			{
				case ToolState.Center:
					this.startPoint2D = ToView(this.currentPoint);
					this.state = this.withReferencePoint ? ToolState.ReferenceDirection : ToolState.Angle;
					return Result.GoOn;

				case ToolState.ReferenceDirection:
					Vector2 p = ToView(this.currentPoint);
					double dx = p.x - this.startPoint2D.x;
					double dy = p.y - this.startPoint2D.y;
					double length = Math.Sqrt(dx * dx + dy * dy);
					if (Util.NearZero(length))
					{
						return Result.GoOn;
					}
					this.baseAxis2D = new Vector2(dx / length, dy / length);
					this.state = ToolState.Angle;
					return Result.GoOn;

				default:
					double angle = CalculateAngle(this.currentPoint);
					if (!Util.NearZero(angle))
					{
						ViewMan2D viewMan = this.ViewMan;
						Vector3 center = viewMan.ViewManCtoWC(new Vector3(this.startPoint2D.x, this.startPoint2D.y, 0.0));
						Vector3 normal = viewMan.ViewPlane.Normal;
						this.document.RotateObjects(this.transformableObjects, center, normal, -angle, true, true, this.undoText);
					}
					return Result.Done;
			}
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
