using System;
using System.Collections;
using System.Runtime.Serialization;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// The data objects of a dialog object (ICyDialogObject), in the order its pages and
	/// ApplyDataToObject expect them. Clone copies the list, Copy also clones each data object.
	/// </summary>
	[Serializable]
	public class CyDialogDataList : ArrayList, ICyDialogDataList
	{
		private object parent;
		[System.Runtime.Serialization.OptionalField]
		private Torvolio.PrilaZo.IO.FileChunkList dataBlackBox;

		public CyDialogDataList()
		{
		}

		public CyDialogDataList(object parent, int capacity) : base(Math.Max(0, capacity))
		{
			this.parent = parent;
		}

		/// <summary>
		/// The object the data belongs to.
		/// </summary>
		public object Parent
		{
			get { return parent; }
			set { parent = value; }
		}

		/// <summary>
		/// The file chunks of data objects this program does not know, which the diagnostics plug-in's
		/// doc browser clears; null when there are none (no loader fills it yet).
		/// </summary>
		public Torvolio.PrilaZo.IO.FileChunkList DataBlackBox
		{
			get { return dataBlackBox; }
		}

		public new CyDialogData this[int index]
		{
			get { return (CyDialogData)base[index]; }
			set { base[index] = value; }
		}

		public int Add(CyDialogData value)
		{
			return base.Add(value);
		}

		public void AddRange(CyDialogDataList list)
		{
			if (list != null)
				base.AddRange(list);
		}

		public bool Contains(CyDialogData value)
		{
			return base.Contains(value);
		}

		public int IndexOf(CyDialogData value)
		{
			return base.IndexOf(value);
		}

		public void Insert(int index, CyDialogData value)
		{
			base.Insert(index, value);
		}

		public void Remove(CyDialogData value)
		{
			base.Remove(value);
		}

		public void CopyTo(CyDialogData[] array, int arrayIndex)
		{
			base.CopyTo(array, arrayIndex);
		}

		ICyDialogDataEnumerator ICyDialogDataCollection.GetEnumerator()
		{
			return new Enumerator(this);
		}

		/// <summary>
		/// The first data object that is a typeOfData, or null.
		/// </summary>
		public CyDialogData GetTypedObject(Type typeOfData)
		{
			foreach (object obj in this)
				if (obj != null && typeOfData.IsInstanceOfType(obj))
					return (CyDialogData)obj;
			return null;
		}

		/// <summary>
		/// A list of the same objects.
		/// </summary>
		public override object Clone()
		{
			CyDialogDataList list = new CyDialogDataList(parent, Count);
			list.AddRange(this);
			return list;
		}

		/// <summary>
		/// A list of clones of the data objects (null entries stay null).
		/// </summary>
		public CyDialogDataList Copy()
		{
			CyDialogDataList list = new CyDialogDataList(parent, Count);
			foreach (CyDialogData data in this)
				list.Add(data != null ? (CyDialogData)data.Clone() : null);
			return list;
		}

		private class Enumerator : ICyDialogDataEnumerator
		{
			private readonly IEnumerator inner;

			public Enumerator(CyDialogDataList list)
			{
				inner = ((ArrayList)list).GetEnumerator();
			}

			public CyDialogData Current
			{
				get { return (CyDialogData)inner.Current; }
			}

			public bool MoveNext()
			{
				return inner.MoveNext();
			}

			public void Reset()
			{
				inner.Reset();
			}
		}
	}
}
