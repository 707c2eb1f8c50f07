/*
 * Keeps one world point beside the object's transformation and draws it as a marker, by default in
 * the top view only. The constructor copies the point and moves the transformation by it. Every
 * move, turn, transform or mirror first goes to the base object and then applies the same change
 * to the stored point, so the two stay together. Dragging works through a single drag point that
 * links the stored vector itself.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Dragging;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A point of the plan or of a view, drawn with the marker of its <see cref="Point2DProperties"/>.
	/// The point is the origin of the object's transformation.
	/// </summary>
	[Serializable]
	public class BasePoint : BaseObject, IGrapics2DElement
	{
		/// <summary>
		/// The point (world coordinates); drag points edit it directly.
		/// </summary>
		protected Vector3 point;

		public BasePoint(Document doc, bool viewSpecific, Vector3 point, Point2DProperties properties)
			: base(doc)
		{
			// Both arguments are required; a null throws before any state is set.
			if (point == null)
				throw new BaseArgumentNullException("point");
			if (properties == null)
				throw new BaseArgumentNullException("properties");

			ObjectVersion = 1;
			this.objectViewSpecific = viewSpecific;
			// A new vector, so later transformations of this object do not move the caller's
			// vector.
			this.point = new Vector3(point);
			this.transformation.Move(point);
			// The list holds a clone, so this object keeps its own properties instance.
			this.objectProps.Add((Point2DProperties)properties.Clone());
		}

		public BasePoint(BasePoint source)
			: base(source)
		{
			// A separate vector, so a copy and its source can be moved independently.
			this.point = new Vector3(source.point);
		}

		protected BasePoint(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Read under the same key that GetObjectData writes.
			this.point = (Vector3)info.GetValue("Point", typeof(Vector3));
		}

		/// <summary>
		/// The point (world coordinates).
		/// </summary>
		public Vector3 Point
		{
			get { return this.point; }
		}

		public Point2DProperties Props2D
		{
			get { return this.objectProps.GetTypedObject(typeof(Point2DProperties)) as Point2DProperties; }
		}

		/// <summary>
		/// A point that does not belong to a view is drawn in the top view only.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (viewMan == null || (!this.IsViewSpecific && !(viewMan is ViewManTopView)))
			{
				return;
			}
			Point2DProperties props = this.Props2D;
			// Without Point2DProperties in the list there is no marker to draw, so nothing is
			// inserted.
			if (props == null)
			{
				return;
			}
			viewMan.InsertPoint(this, this.Point, props.MarkerProps,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable,
				this.DrawingPriority);
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		public override DragPointList GetDragPoints(DragPoint.eType type)
		{
			// Both change_coordinates and touch_point requests get the same single
			// change_coordinates drag point; other types go to the base object.
			if (type == DragPoint.eType.change_coordinates || type == DragPoint.eType.touch_point)
			{
				DragPointList dragPoints = new DragPointList();
				DragPoint dragPoint = new DragPoint();
				dragPoint.Type = DragPoint.eType.change_coordinates;
				// The field itself, not a copy, so moving the drag point moves the stored point;
				// there is no second link point.
				dragPoint.LinkPoint1 = this.Point;
				dragPoint.LinkPoint2 = null;
				dragPoint.IsModified = false;
				dragPoints.Add(dragPoint);
				return dragPoints;
			}
			return base.GetDragPoints(type);
		}

		/// <summary>
		/// A point lies in its drawing plane: turns about other axes are refused.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			// A RotateX or RotateY flag refuses the change, even if other flags are set; every
			// other case is left to the base object.
			if (FlagSet.AnyFlagsSet(modification, Modifications.RotateX | Modifications.RotateY))
			{
				return false;
			}
			return base.IsMutableBy(modification);
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			// Base first, then the same translation on the point.
			base.Move(translation, createUndoEntry);
			this.point.Translate(translation);
		}

		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			this.point.Rotate(center, axis, angle);
		}

		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			base.Transform(matrix, createUndoEntry);
			this.point.Transform(matrix);
		}

		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			base.Mirror(center, axis, createUndoEntry);
			// Mirrors in the plane through center whose normal is axis.
			this.point.Transform(Matrix4.Mirror(new Plane(axis, center)));
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Point", this.point);
		}

		public void RotateInViewPlane(Vector3 center, double angle)
		{
			// A turn about the z axis through center, with no undo entry.
			this.Rotate(center, Vector3.unitZ, angle, false);
		}

		public override object Clone()
		{
			BasePoint obj = new BasePoint(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BasePoint(this);
		}
	}
}
