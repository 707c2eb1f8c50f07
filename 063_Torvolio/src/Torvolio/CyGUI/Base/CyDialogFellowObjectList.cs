using System;
using System.Collections;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// The objects edited together with a dialog object (e.g. the floor slab of a room); a page
	/// dialog shows their pages under a node of their own and applies their data with the
	/// dialog object's. Adding an ICyDialogFellowObject makes the list's parent its parent object.
	/// </summary>
	[Serializable]
	public class CyDialogFellowObjectList : ArrayList
	{
		private readonly object parent;
		private bool readOnly;

		public CyDialogFellowObjectList()
		{
		}

		public CyDialogFellowObjectList(object parent, int capacity) : base(Math.Max(0, capacity))
		{
			this.parent = parent;
		}

		public object Parent
		{
			get { return parent; }
		}

		public override bool IsReadOnly
		{
			get { return readOnly; }
		}

		public override bool IsFixedSize
		{
			get { return readOnly; }
		}

		private void CheckWritable()
		{
			if (readOnly)
				throw new NotSupportedException("The list of fellow objects is read-only.");
		}

		public override int Add(object value)
		{
			CheckWritable();
			ICyDialogFellowObject fellow = value as ICyDialogFellowObject;
			if (fellow != null && parent is ICyDialogObject)
				fellow.ParentDialogObject = (ICyDialogObject)parent;
			return base.Add(value);
		}

		public override void Insert(int index, object value)
		{
			CheckWritable();
			ICyDialogFellowObject fellow = value as ICyDialogFellowObject;
			if (fellow != null && parent is ICyDialogObject)
				fellow.ParentDialogObject = (ICyDialogObject)parent;
			base.Insert(index, value);
		}

		public override void Remove(object obj)
		{
			CheckWritable();
			int index = IndexOf(obj);
			if (index >= 0)
				RemoveAt(index);
		}

		public override void RemoveAt(int index)
		{
			CheckWritable();
			ICyDialogFellowObject fellow = this[index] as ICyDialogFellowObject;
			if (fellow != null && fellow.ParentDialogObject == parent)
				fellow.ParentDialogObject = null;
			base.RemoveAt(index);
		}

		public override void Clear()
		{
			CheckWritable();
			for (int i = Count - 1; i >= 0; i--)
				RemoveAt(i);
		}

		/// <summary>
		/// Removes every object of the given type (or derived from it).
		/// </summary>
		public void RemoveByType(Type type)
		{
			for (int i = Count - 1; i >= 0; i--)
				if (type.IsInstanceOfType(this[i]))
					RemoveAt(i);
		}

		public override object Clone()
		{
			CyDialogFellowObjectList list = new CyDialogFellowObjectList(parent, Count);
			foreach (object obj in this)
				list.AddUnchecked(obj);
			return list;
		}

		private void AddUnchecked(object obj)
		{
			base.Add(obj);
		}

		/// <summary>
		/// A read-only list of the same objects; null for null.
		/// </summary>
		public static CyDialogFellowObjectList ReadOnly(CyDialogFellowObjectList list)
		{
			if (list == null)
				return null;
			CyDialogFellowObjectList readOnlyList = (CyDialogFellowObjectList)list.Clone();
			readOnlyList.readOnly = true;
			return readOnlyList;
		}
	}
}
