using System;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Tool for mirroring the selected objects at an axis given by two points in the view plane.
	/// At the axis (atAxis) the objects are mirrored at the line through both points; otherwise
	/// at a parallel line through the centre of the first object's outline. With createCopy the
	/// objects stay and mirrored copies are made: at the axis they are inserted on the first
	/// object's foil, at the centre they go to the copy buffer.
	/// </summary>
	public class ToolMirror : Tool
	{
		protected readonly bool atAxis;
		protected readonly bool createCopy;
		protected BaseObjectCollList objects = new BaseObjectCollList();
		/// <summary>
		/// A point of the mirror plane: the first point of the axis, or the objects' centre.
		/// </summary>
		protected Vector3 center = new Vector3();
		protected Vector3 axisStart;
		protected Vector3 axisEnd;

		public ToolMirror(IViewMap viewMap, Document doc, BFoil foil, Cursor cursor, bool atAxis, bool createCopy)
			: base(doc, foil, ResourceHelper.GetString("strInsertMirroredObject"), cursor, ExclusiveMode.Exclusive)
		{
			this.startViewMap = viewMap;
			this.atAxis = atAxis;
			this.createCopy = createCopy;
			this.restrictToWorkingPlane = false;

			// Only the selected objects that can be mirrored are taken.
			foreach (IBaseObject baseObject in this.document.SelectedObjects)
			{
				if (baseObject.IsMutableBy(Modifications.MirrorByAxis))
				{
					this.objects.Add(baseObject);
				}
			}
			if (!atAxis && this.objects.Count > 0)
			{
				this.center = this.GetObjectsCenter();
			}
			if (this.cursor == null)
			{
				this.cursor = new CursorMirrow(this, this.objects, new Vector3());
			}
		}

		/// <summary>
		/// The normal of the mirror plane: perpendicular to the axis and to the view direction (the
		/// plane holds the axis and the view direction). Null until both points are given.
		/// </summary>
		public Vector3 Axis
		{
			get { return this.GetNormal(this.axisStart, this.axisEnd); }
		}

		/// <summary>
		/// The mirror with the current point as the axis end (the cursor's preview); no change
		/// before the first point.
		/// </summary>
		public Matrix4 GetMirrorMatrix(Vector3 point)
		{
			Matrix4 matrix = new Matrix4();
			Vector3 normal = this.GetNormal(this.axisStart, point);
			if (normal != null)
			{
				matrix.InitMirrored(this.atAxis ? this.axisStart : this.center, normal);
			}
			return matrix;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);
			if (this.objects.Count == 0)
			{
				return Result.Done;
			}
			if (this.axisStart == null)
			{
				this.axisStart = new Vector3(this.lastTransferPoint);
				return Result.GoOn;
			}
			// Two equal points give no axis: wait for another one.
			if (this.GetNormal(this.axisStart, this.lastTransferPoint) == null)
			{
				return Result.GoOn;
			}
			this.axisEnd = new Vector3(this.lastTransferPoint);
			if (this.atAxis)
			{
				this.center = new Vector3(this.axisStart);
			}
			this.MirrorObject();
			return Result.Done;
		}

		/// <summary>
		/// Mirrors the objects (or, with createCopy, mirrored copies of them) at the mirror plane
		/// through <see cref="center"/> with the normal <see cref="Axis"/>.
		/// </summary>
		protected virtual void MirrorObject()
		{
			try
			{
				if (!this.createCopy)
				{
					this.document.MirrorObjects(this.objects, this.center, this.Axis, true);
					return;
				}

				BaseObjectCollList copies = new BaseObjectCollList();
				foreach (IBaseObject baseObject in this.objects)
				{
					BaseObject copy = baseObject.Clone() as BaseObject;
					if (copy != null)
					{
						copies.Add(copy);
					}
				}
				this.document.DocUndoManager.OpenEntry(UndoManager.UndoType.Inserted, this.undoText);
				this.document.MirrorObjects(copies, this.center, this.Axis, false);
				if (!this.atAxis)
				{
					// The copies are not inserted: they are placed from the copy buffer.
					Application.CopyBuffer.Clear();
					Application.CopyBuffer.AddRange(copies);
				}
				else
				{
					this.document.Insert(copies, this.objects[0].Foil, Document.UndoMode.CreateItem);
				}
				this.document.DocUndoManager.CloseEntry();
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.Message, LoggingType.Error);
			}
		}

		/// <summary>
		/// The centre of the first object's outline in the start view (a 3D view: the top view).
		/// </summary>
		protected virtual Vector3 GetObjectsCenter()
		{
			ViewMan2D viewMan = this.startViewMap?.ViewMan as ViewMan2D ?? this.document.GetViewManTopView();
			CyMath.Geo2D.Poly2 outline = this.objects[0].GetPoly2D(viewMan);
			if (outline == null || outline.PointCount == 0)
			{
				return new Vector3();
			}
			return viewMan.ViewManCtoWC(new Vector3(outline.GetCenter()));
		}

		private Vector3 GetNormal(Vector3 start, Vector3 end)
		{
			if (start == null || end == null)
			{
				return null;
			}
			Vector3 viewDirection = new Vector3(0.0, 0.0, 1.0);
			ViewMan2D viewMan = this.startViewMap?.ViewMan as ViewMan2D;
			if (viewMan != null)
			{
				viewDirection = viewMan.ViewManCtoWC(new Vector3(0.0, 0.0, 1.0)) - viewMan.ViewManCtoWC(new Vector3());
			}
			Vector3 direction = end - start;
			Vector3 normal = new Vector3(
				direction.y * viewDirection.z - direction.z * viewDirection.y,
				direction.z * viewDirection.x - direction.x * viewDirection.z,
				direction.x * viewDirection.y - direction.y * viewDirection.x);
			if (Util.NearZero(normal.Length))
			{
				return null;
			}
			normal.Normalize();
			return normal;
		}
	}
}
