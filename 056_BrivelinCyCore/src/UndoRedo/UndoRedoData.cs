using System;
using System.Collections.Generic;

using Torvolio.CyCore.Tools;

namespace Torvolio.CyCore.UndoRedo
{
	/// <summary>
	/// What an undo or redo step did: the entry carried out and its direction. The undo manager
	/// tells every object of the document (<see cref="BaseObject.OnDocumentUndoRedo"/>) and the
	/// active tool (<see cref="Tool.OnUndoRedo"/>) about it, before the entry is cleared, so that
	/// objects depending on the changed ones can follow.
	/// </summary>
	public class UndoRedoData
	{
		private readonly UndoRedoEntry undoRedoEntry;
		private readonly bool isUndo;

		public UndoRedoData(UndoRedoEntry undoRedoEntry, bool isUndo)
		{
			this.undoRedoEntry = undoRedoEntry;
			this.isUndo = isUndo;
		}

		/// <summary>
		/// The entry carried out.
		/// </summary>
		public UndoRedoEntry UndoRedoEntry
		{
			get { return this.undoRedoEntry; }
		}

		/// <summary>
		/// True for an undo, false for a redo.
		/// </summary>
		public bool IsUndo
		{
			get { return this.isUndo; }
		}

		/// <summary>
		/// Tells the objects of the document (those of its group and of the groups in it) and its
		/// active tool about the step.
		/// </summary>
		internal void Notify(Document document)
		{
			if (document == null || document.DocumentGroup == null)
			{
				return;
			}
			List<BaseObject> objects = new List<BaseObject>();
			foreach (IBaseObject obj in document.DocumentGroup.BaseObjectList)
			{
				BaseObject baseObject = obj as BaseObject;
				if (baseObject == null)
				{
					continue;
				}
				objects.Add(baseObject);
				BGroup group = baseObject as BGroup;
				if (group != null)
				{
					foreach (IBaseObject member in group.BaseObjectList)
					{
						if (member is BaseObject && member != baseObject)
						{
							objects.Add((BaseObject)member);
						}
					}
				}
			}
			foreach (BaseObject baseObject in objects)
			{
				baseObject.OnDocumentUndoRedo(document, this);
			}
			if (document.ToolStack != null)
			{
				Tool tool = document.ToolStack.Peek();
				if (tool != null)
				{
					tool.OnUndoRedo(this);
				}
			}
		}
	}
}
