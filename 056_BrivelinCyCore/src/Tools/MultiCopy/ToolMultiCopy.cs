using System;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools.MultiCopy
{
	/// <summary>
	/// Copies the selected objects several times: a base point and a target point give the vector;
	/// the copies are laid out by it as <see cref="Options"/> says (repeated, or shared out evenly)
	/// in one undo step.
	/// </summary>
	public class ToolMultiCopy : Tool
	{
		private readonly BaseObjectCollList copiedObjects = new BaseObjectCollList();
		private readonly ToolMultiCopyOptions options = new ToolMultiCopyOptions();
		private Vector3 basePoint;

		public ToolMultiCopy(Document doc, BFoil foil)
			: base(doc, foil, ResourceHelper.GetString("ToolMultiCopy.UndoText"), null, Tool.ExclusiveMode.Exclusive)
		{
			this.restrictToWorkingPlane = false;
			foreach (BaseObject baseObject in this.document.SelectedObjects)
			{
				if (!baseObject.IsMutableBy(Modifications.Copy) || this.copiedObjects.Contains(baseObject))
				{
					continue;
				}
				this.copiedObjects.Add(baseObject);
				// each object may restrict how it is copied
				baseObject.ModifyMutationOptions(Modifications.Copy, this.options);
				// its children (a wall's windows) are copied along, as the mirror copy of 060 ToolMirrorAECElement does
				System.Collections.Generic.List<Groups.IGroupableBaseObject> children = new System.Collections.Generic.List<Groups.IGroupableBaseObject>();
				baseObject.GroupAddChildren(children);
				foreach (BaseObject child in children)
				{
					if (!this.copiedObjects.Contains(child))
					{
						this.copiedObjects.Add(child);
					}
				}
			}
		}

		public ToolMultiCopyOptions Options
		{
			get { return this.options; }
		}

		/// <summary>
		/// The point the copying vector starts at; null until it is picked.
		/// </summary>
		public Vector3 BasePoint
		{
			get { return this.basePoint; }
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			if (this.copiedObjects.Count == 0)
			{
				return Result.Done;
			}

			if (this.basePoint == null)
			{
				this.basePoint = new Vector3(this.currentPoint);
				this.cursor = new CursorBaseObject(this, this.copiedObjects, this.basePoint);
				return Result.GoOn;
			}

			Vector3 picked = this.currentPoint - this.basePoint;
			if (Util.NearZero(picked.Length))
			{
				return Result.GoOn;
			}

			bool opened = this.document.DocUndoManager.OpenEntry(UndoRedo.UndoManager.UndoType.Inserted, this.undoText);
			try
			{
				for (int i = 1; i <= this.options.Count; i++)
				{
					Vector3 offset = this.options.GetOffset(picked, i);
					Matrix4 matrix = new Matrix4();
					matrix.InitTranslated(offset.x, offset.y, offset.z);
					this.document.CopyAndInsert(this.copiedObjects, matrix, Document.UndoMode.CreateItem);
				}
			}
			finally
			{
				if (opened)
				{
					this.document.DocUndoManager.CloseEntry();
				}
			}
			return Result.Done;
		}
	}
}
