using System;
using System.ComponentModel;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Tells which objects are being removed from a document or were removed, whether the removal
	/// reacts to another change and whether it is an undo.
	/// </summary>
	public class RemoveObjectsEventArgs : EventArgs
	{
		public enum RemoveType
		{
			Delete,
			DisableClipping
		}

		private readonly Document document;
		private readonly BaseObjectCollList objects;
		private readonly bool reactive;
		private readonly bool isUndo;
		private readonly RemoveType type;
		private readonly BaseObjectCollList resultList1;
		private readonly BaseObjectCollList resultList2;
		private readonly BaseObjectCollList resultList3;
		private readonly CancelEventArgs cancelEventArgs;

		public RemoveObjectsEventArgs(Document document, BaseObjectCollList objects, bool reactive, bool isUndo)
			: this(document, objects, reactive, isUndo, RemoveType.Delete)
		{
		}

		public RemoveObjectsEventArgs(Document document, BaseObjectCollList objects, bool reactive, bool isUndo, RemoveType type)
		{
			this.document = document;
			// the event that only brackets a delete (DisableClipping) names no objects: its handlers read none
			this.objects = objects ?? new BaseObjectCollList();
			this.reactive = reactive;
			this.isUndo = isUndo;
			this.type = type;
			this.resultList1 = objects != null ? new BaseObjectCollList(objects) : new BaseObjectCollList();
			this.resultList2 = new BaseObjectCollList();
			this.resultList3 = new BaseObjectCollList();
			this.cancelEventArgs = new CancelEventArgs();
		}

		public Document Document
		{
			get { return this.document; }
		}

		public BaseObjectCollList Objects
		{
			get { return this.objects; }
		}

		public bool Reactive
		{
			get { return this.reactive; }
		}

		public bool IsUndo
		{
			get { return this.isUndo; }
		}

		public RemoveType Type
		{
			get { return this.type; }
		}

		/// <summary>
		/// The objects that are removed: at first the objects of the event; a handler may change the
		/// list, and the document takes it.
		/// </summary>
		public BaseObjectCollList ResultList1
		{
			get { return this.resultList1; }
		}

		/// <summary>
		/// Objects a handler collects while the objects are removed (empty at first).
		/// </summary>
		public BaseObjectCollList ResultList2
		{
			get { return this.resultList2; }
		}

		/// <summary>
		/// More objects a handler collects (empty at first).
		/// </summary>
		public BaseObjectCollList ResultList3
		{
			get { return this.resultList3; }
		}

		/// <summary>
		/// A handler that stops the change sets Cancel.
		/// </summary>
		public CancelEventArgs CancelEventArgs
		{
			get { return this.cancelEventArgs; }
		}
	}
}
