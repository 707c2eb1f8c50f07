using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools.MultiSelection;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Moves the selected objects. The move goes from a start point to the point given last: the
	/// start point is picked first (with a reference point), is where the mouse went down (when
	/// the move ends on mouse up, i.e. dragging) or else the mutation origin of the first object.
	/// Each object is moved under its own constraints (<see cref="MultiSelectionModification"/>).
	/// </summary>
	public class ToolMove : Tool, IMultiSelectionTool
	{
		[Flags]
		public enum ToolMoveFlags
		{
			None = 0,
			WithReferencePoint = 1 << 0,
			ShowOptionsControl = 1 << 1,
			FinishOnMouseUp = 1 << 2,
			/// <summary>The move has no start point yet: it starts at the first point given.</summary>
			UndefinedMove = 1 << 3,
			/// <summary>The moved object keeps its rotation to the wall it snaps to.</summary>
			ConstrainedRotationToWall = 1 << 4,
			/// <summary>The objects were just pasted: their insertion's undo step takes them out with the move, which
			/// records no step of its own.</summary>
			Pasted = 1 << 5
		}

		protected List<MultiSelectionModification> transformableObjects = new List<MultiSelectionModification>();
		protected readonly Vector3 translation = new Vector3();
		protected readonly bool withReferencePoint;
		protected readonly ToolMoveFlags toolMoveFlags;
		private readonly bool finishOnMouseUp;
		private Vector3 startPoint;

		public ToolMove(Document doc, BFoil foil, bool withReferencePoint, bool showOptionsControl, bool finishOnMouseUp)
			: this(doc, foil,
				(withReferencePoint ? ToolMoveFlags.WithReferencePoint : ToolMoveFlags.None) |
				(showOptionsControl ? ToolMoveFlags.ShowOptionsControl : ToolMoveFlags.None) |
				(finishOnMouseUp ? ToolMoveFlags.FinishOnMouseUp : ToolMoveFlags.None))
		{
		}

		public ToolMove(Document doc, BFoil foil, ToolMoveFlags toolMoveFlags)
			: base(doc, foil, ResourceHelper.GetString("ToolMove.UndoText"), null, Tool.ExclusiveMode.Exclusive)
		{
			this.toolMoveFlags = toolMoveFlags;
			this.withReferencePoint = (toolMoveFlags & ToolMoveFlags.WithReferencePoint) != 0;
			this.finishOnMouseUp = (toolMoveFlags & ToolMoveFlags.FinishOnMouseUp) != 0;
			this.restrictToWorkingPlane = false;

			BaseObjectCollList movedObjects = new BaseObjectCollList();
			foreach (BaseObject baseObject in this.document.SelectedObjects)
			{
				// objects that cannot be moved in any direction are left where they are
				if (!baseObject.IsMutableBy(Modifications.MoveX) &&
					!baseObject.IsMutableBy(Modifications.MoveY) &&
					!baseObject.IsMutableBy(Modifications.MoveZ))
				{
					continue;
				}
				// a child whose mutation parent is moved too follows its parent (e.g. a wall's window)
				if (this.document.SelectedObjects.Contains(baseObject.GetMutationParent(Modifications.Move)))
				{
					continue;
				}
				this.transformableObjects.Add(new MultiSelectionModification(baseObject, Modifications.Move, this));
				movedObjects.Add(baseObject);
			}

			// Without a reference point and without dragging, the objects hang at the cursor by
			// the origin of the first of them.
			if (!this.withReferencePoint && !this.finishOnMouseUp &&
				(toolMoveFlags & ToolMoveFlags.UndefinedMove) == 0 && this.transformableObjects.Count > 0)
			{
				this.startPoint = new Vector3(this.transformableObjects[0].MutationOrigin);
				this.currentPoint.CopyValuesFrom(this.startPoint);
			}

			this.cursor = new CursorBaseObject(this, movedObjects, this.startPoint ?? this.currentPoint);
		}

		#region properties

		public bool WithReferencePoint
		{
			get { return this.withReferencePoint; }
		}

		public ToolMoveFlags MoveFlags
		{
			get { return this.toolMoveFlags; }
		}

		/// <summary>
		/// The point the move starts from; null until it is known.
		/// </summary>
		public virtual Vector3 StartPoint
		{
			get { return this.startPoint; }
		}

		/// <summary>
		/// The translation of the last move.
		/// </summary>
		public Vector3 Translation
		{
			get { return this.translation; }
		}

		/// <summary>
		/// When set, the move keeps the height: the translation has no z part.
		/// </summary>
		public bool DisableZ { get; set; }

		public List<MultiSelectionModification> MultiSelection
		{
			get { return this.transformableObjects; }
		}

		#endregion

		/// <summary>
		/// Dragging: the view starts this tool once the pressed mouse has moved off its spot, and the
		/// move starts at the point where that happened.
		/// </summary>
		public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			Result result = base.OnMouseMove(sender, e, viewMap);
			if (this.finishOnMouseUp && this.startPoint == null && e.Button == MouseButtons.Left)
			{
				return this.TransferPoint(this.currentPoint);
			}
			return result;
		}

		public override Result OnMouseUp(object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
		{
			// Dragging: releasing the left button where the mouse went down and moved to ends the move.
			if (this.finishOnMouseUp && this.startPoint != null && e.Button == MouseButtons.Left)
			{
				return this.TransferPoint(this.currentPoint);
			}
			return base.OnMouseUp(sender, e, viewMap, contextMenu);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			if (this.transformableObjects.Count == 0)
			{
				return Result.Done;
			}

			if (this.startPoint == null)
			{
				// the first point is where the move starts
				this.startPoint = new Vector3(this.currentPoint);
				InitializeConstrainPoint(this.startPoint);
				BaseObjectCollList movedObjects = new BaseObjectCollList();
				foreach (MultiSelectionModification modification in this.transformableObjects)
				{
					movedObjects.Add(modification.TransformableObject);
				}
				this.cursor = new CursorBaseObject(this, movedObjects, this.startPoint);
				return Result.GoOn;
			}

			this.translation.CopyValuesFrom(this.currentPoint - this.startPoint);
			if (this.DisableZ) this.translation.z = 0;
			MoveSelectedObjects(new Vector3(), (this.toolMoveFlags & ToolMoveFlags.Pasted) == 0);
			return Result.Done;
		}

		/// <summary>
		/// Moves every object by the translation, each constrained on its own; all in one undo step.
		/// </summary>
		/// <param name="lastPos">The translation already applied (moving on from there).</param>
		protected virtual void MoveSelectedObjects(Vector3 lastPos, bool undo = true)
		{
			if (Util.NearZero(this.translation.LengthSquared))
			{
				return;
			}
			BaseObjectCollList objects = new BaseObjectCollList(this.transformableObjects.Count);
			Vector3List translations = new Vector3List(this.transformableObjects.Count);
			foreach (MultiSelectionModification modification in this.transformableObjects)
			{
				Vector3 target = modification.MutationOrigin + (this.translation - lastPos);
				this.lastCurrentPoint = new Vector3(modification.MutationOrigin);
				modification.ToolConstraintStack.ConstrainPoint(this, ref target);
				objects.Add(modification.TransformableObject);
				translations.Add(target - modification.MutationOrigin);
			}
			this.document.MoveObjects(objects, translations, undo);
		}

		#region IMultiSelectionTool

		public void InitializeConstrainPoint(Vector3 point)
		{
			if (point != null)
			{
				this.lastCurrentPoint = new Vector3(point);
			}
		}

		public Vector3 GetCurrentPoint(MultiSelectionModification selectionModification)
		{
			if (selectionModification == null || this.startPoint == null)
			{
				return new Vector3(this.currentPoint);
			}
			Vector3 point = selectionModification.MutationOrigin + (this.currentPoint - this.startPoint);
			selectionModification.ToolConstraintStack.ConstrainPoint(this, ref point);
			return point;
		}

		#endregion

		/// <summary>
		/// Shows the translation (x, y, z and length) in the status bar.
		/// </summary>
		public override void SetStatusbarText()
		{
			try
			{
				Vector3 move = this.startPoint != null ? this.currentPoint - this.startPoint : new Vector3();
				Application.StatusbarText = string.Format(ResourceHelper.GetString("ToolMove.StatusText"),
					Util.Round(move.x, 2), Util.Round(move.y, 2), Util.Round(move.z, 2), Util.Round(move.Length, 2));
			}
			catch { }
		}
	}
}
