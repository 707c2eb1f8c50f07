/*
 * Maintains ViewMan references in a growing array whose slots below count are in use, with
 * switches for refusing duplicates and for read-only copies. Mutating members check writability,
 * then indices or uniqueness, then edit the array and increment version. The nested Enumerator
 * checks that counter on every MoveNext and throws once the list has changed. IndexOf does the
 * equality work for Contains, Remove and the uniqueness checks, while GetByKey searches by
 * ViewManGuid. Clone, Copy and ReadOnly produce lists with their own array via MemberwiseClone.
 */
using System;
using System.Collections;
using Torvolio.CyCore;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// Enumerates the elements of a <see cref="ViewManCollList"/>.
	/// </summary>
	public interface IViewManEnumerator : IEnumerator
	{
		new ViewMan Current { get; }
	}

	/// <summary>
	/// A typed list of <see cref="ViewMan"/> elements. With <see cref="IsUnique"/> set, an element is held only once.
	/// </summary>
	[Serializable]
	public class ViewManCollList : IList, ICollection, IEnumerable, ICloneable
	{
		/// <summary>
		/// Slots from count upward are kept null; the removal methods clear what they vacate so
		/// dropped managers are not held.
		/// </summary>
		private ViewMan[] items;
		private int count;
		private bool isUnique;
		private bool isReadOnly;
		/// <summary>
		/// Counts content changes. It is not serialized, so it reads zero after deserialization.
		/// </summary>
		[NonSerialized]
		private int version;
		[NonSerialized]
		private object tag;

		public ViewManCollList() : this(16) { }

		/// <summary>
		/// A minimum length of 1 keeps EnsureCapacity's doubling from staying at zero.
		/// </summary>
		public ViewManCollList(int capacity)
		{
			this.items = new ViewMan[capacity < 1 ? 1 : capacity];
		}

		/// <summary>
		/// The uniqueness rule is set before AddRange, so it applies while filling. The copy is
		/// writable even if the source was not. A null source yields an empty list of capacity 16.
		/// </summary>
		public ViewManCollList(ViewManCollList collection) : this(collection != null ? collection.Count : 16)
		{
			if (collection != null)
			{
				this.isUnique = collection.isUnique;
				this.AddRange(collection);
			}
		}

		/// <summary>
		/// An array source leaves uniqueness off, so repeated entries survive.
		/// </summary>
		public ViewManCollList(ViewMan[] array) : this(array != null ? array.Length : 16)
		{
			if (array != null)
			{
				this.AddRange(array);
			}
		}

		public virtual int Capacity
		{
			get { return this.items.Length; }
			// Copies live slots into a fresh array. Below Count throws, and 0 on an empty list
			// gives length 1. Enumerators are unaffected because version does not change.
			set
			{
				if (value < this.count) throw new ArgumentOutOfRangeException("Capacity");
				ViewMan[] newItems = new ViewMan[value < 1 ? 1 : value];
				Array.Copy(this.items, newItems, this.count);
				this.items = newItems;
			}
		}

		public int Count { get { return this.count; } }

		/// <summary>
		/// Free data a caller keeps with the list (not serialized).
		/// </summary>
		public object Tag
		{
			get { return this.tag; }
			set { this.tag = value; }
		}

		public virtual bool IsFixedSize { get { return this.isReadOnly; } }

		public virtual bool IsReadOnly { get { return this.isReadOnly; } }

		public bool IsSynchronized { get { return false; } }

		public object SyncRoot { get { return this; } }

		/// <summary>
		/// With true, adding an element that the list already holds throws <see cref="NotSupportedException"/>.
		/// </summary>
		public virtual bool IsUnique
		{
			get { return this.isUnique; }
			set
			{
				// Checks only on the off-to-on switch. A slot whose first equal index is lower is
				// a duplicate. For [a, b, a], index 2 yields 0, so it throws and isUnique stays
				// false.
				if (value && !this.isUnique)
				{
					for (int i = 0; i < this.count; i++)
					{
						if (this.IndexOf(this.items[i]) != i) throw new NotSupportedException("The list holds duplicate elements.");
					}
				}
				this.isUnique = value;
			}
		}

		public virtual ViewMan this[int index]
		{
			get
			{
				this.CheckIndex(index, this.count);
				return this.items[index];
			}
			set
			{
				this.CheckWritable();
				this.CheckIndex(index, this.count);
				// The slot's own equal element does not count as a clash; one at another index
				// does. In [a, b], [0] = a succeeds and [1] = a throws.
				if (this.isUnique && this.IndexOf(value) >= 0 && this.IndexOf(value) != index) throw new NotSupportedException("The list holds this element already.");
				this.items[index] = value;
				this.version++;
			}
		}

		/// <summary>
		/// The view manager whose <see cref="ViewMan.ViewManGuid"/> is the key; null when none is.
		/// </summary>
		public ViewMan GetByKey(Guid viewManGuid)
		{
			// Scans in order past null entries and returns the first ViewMan with a matching
			// ViewManGuid.
			for (int i = 0; i < this.count; i++)
			{
				if (this.items[i] != null && this.items[i].ViewManGuid == viewManGuid) return this.items[i];
			}
			return null;
		}

		public virtual int Add(ViewMan value)
		{
			this.CheckWritable();
			if (this.isUnique && this.IndexOf(value) >= 0) throw new NotSupportedException("The list holds this element already.");
			// Full storage doubles before the write, for example 16 to 32. The returned index is
			// count before it is incremented.
			this.EnsureCapacity(this.count + 1);
			this.items[this.count] = value;
			this.version++;
			return this.count++;
		}

		public virtual void AddRange(ViewManCollList collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");
			// Copying the source out first means adding the list to itself appends each current
			// element once.
			ViewMan[] values = collection.ToArray();
			foreach (ViewMan value in values) this.Add(value);
		}

		public virtual void AddRange(ViewMan[] array)
		{
			if (array == null) throw new ArgumentNullException("array");
			foreach (ViewMan value in array) this.Add(value);
		}

		public virtual void Clear()
		{
			this.CheckWritable();
			// Drops the references in use; the capacity stays as it was.
			Array.Clear(this.items, 0, this.count);
			this.count = 0;
			this.version++;
		}

		public bool Contains(ViewMan value) { return this.IndexOf(value) >= 0; }

		public int IndexOf(ViewMan value)
		{
			for (int i = 0; i < this.count; i++)
			{
				// object.Equals lets null entries match a null value. Other matches follow the
				// ViewMan's Equals.
				if (object.Equals(this.items[i], value)) return i;
			}
			return -1;
		}

		public virtual void Insert(int index, ViewMan value)
		{
			this.CheckWritable();
			// Using count + 1 as the bound permits inserting at Count, the end position.
			this.CheckIndex(index, this.count + 1);
			if (this.isUnique && this.IndexOf(value) >= 0) throw new NotSupportedException("The list holds this element already.");
			this.EnsureCapacity(this.count + 1);
			// Opens a gap by shifting the tail up one slot; the overlap is handled by Array.Copy.
			// Inserting at 1 into 3 items shifts slots 1..2 to 2..3.
			Array.Copy(this.items, index, this.items, index + 1, this.count - index);
			this.items[index] = value;
			this.count++;
			this.version++;
		}

		/// <summary>
		/// Removes the first match only, and silently ignores a value that is not there.
		/// </summary>
		public virtual void Remove(ViewMan value)
		{
			int index = this.IndexOf(value);
			if (index >= 0) this.RemoveAt(index);
		}

		public virtual void RemoveAt(int index)
		{
			this.CheckWritable();
			this.CheckIndex(index, this.count);
			// Lowering count first gives the tail length as count - index. Removing index 1 of 4
			// shifts 2 items down and nulls slot 3.
			this.count--;
			Array.Copy(this.items, index + 1, this.items, index, this.count - index);
			this.items[this.count] = default(ViewMan);
			this.version++;
		}

		public virtual void RemoveRange(int index, int count)
		{
			this.CheckWritable();
			// The parameter hides the count field, so the field is read via this. With 5 items,
			// index 1 and count 2, slots 3..4 move to 1..2 and are then nulled, leaving 3.
			if (index < 0 || count < 0 || index + count > this.count) throw new ArgumentOutOfRangeException("index");
			Array.Copy(this.items, index + count, this.items, index, this.count - index - count);
			Array.Clear(this.items, this.count - count, count);
			this.count -= count;
			this.version++;
		}

		public virtual void Reverse()
		{
			this.CheckWritable();
			Array.Reverse(this.items, 0, this.count);
			this.version++;
		}

		public virtual void Sort(IComparer comparer)
		{
			this.CheckWritable();
			// Sorts only in-use slots. Passing null falls back to the elements' IComparable.
			Array.Sort(this.items, 0, this.count, comparer);
			this.version++;
		}

		public virtual void Sort() { this.Sort(null); }

		public ViewMan[] ToArray()
		{
			ViewMan[] array = new ViewMan[this.count];
			Array.Copy(this.items, array, this.count);
			return array;
		}

		public void CopyTo(ViewMan[] array) { this.CopyTo(array, 0); }

		/// <summary>
		/// Count elements are written from arrayIndex; Array.Copy throws if the target is too
		/// small.
		/// </summary>
		public void CopyTo(ViewMan[] array, int arrayIndex) { Array.Copy(this.items, 0, array, arrayIndex, this.count); }

		public virtual void TrimToSize() { this.Capacity = this.count; }

		/// <summary>
		/// A shallow copy: the new list holds the same elements.
		/// </summary>
		public virtual object Clone()
		{
			ViewManCollList clone = (ViewManCollList)this.MemberwiseClone();
			// Separate arrays, shared managers. isUnique and Tag are copied, and the clone is
			// always writable.
			clone.items = (ViewMan[])this.items.Clone();
			clone.isReadOnly = false;
			return clone;
		}

		/// <summary>
		/// A deep copy: elements that can clone themselves are cloned.
		/// </summary>
		public virtual ViewManCollList Copy()
		{
			ViewManCollList copy = (ViewManCollList)this.Clone();
			for (int i = 0; i < copy.count; i++)
			{
				// Null slots and non-ICloneable managers keep pointing at the same objects as the
				// source.
				ICloneable element = (object)copy.items[i] as ICloneable;
				if (element != null) copy.items[i] = (ViewMan)element.Clone();
			}
			return copy;
		}

		public static ViewManCollList ReadOnly(ViewManCollList collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");
			// Frozen copy: changes made to collection afterward do not reach it.
			ViewManCollList readOnly = (ViewManCollList)collection.Clone();
			readOnly.isReadOnly = true;
			return readOnly;
		}

		public IViewManEnumerator GetEnumerator() { return new Enumerator(this); }

		private void EnsureCapacity(int minimum)
		{
			// Growth is at least twofold, so appends reallocate only occasionally.
			if (minimum > this.items.Length) this.Capacity = Math.Max(minimum, this.items.Length * 2);
		}

		private void CheckIndex(int index, int upper)
		{
			if (index < 0 || index >= upper) throw new ArgumentOutOfRangeException("index");
		}

		private void CheckWritable()
		{
			if (this.isReadOnly) throw new NotSupportedException("The list is read-only.");
		}

		#region IList members
		object IList.this[int index] { get { return this[index]; } set { this[index] = (ViewMan)value; } }
		/// <summary>
		/// Non-ViewMan objects make the cast throw InvalidCastException.
		/// </summary>
		int IList.Add(object value) { return this.Add((ViewMan)value); }
		/// <summary>
		/// The is test rejects other types without throwing, and null along with them, so null
		/// always reports false.
		/// </summary>
		bool IList.Contains(object value) { return value is ViewMan && this.Contains((ViewMan)value); }
		int IList.IndexOf(object value) { return value is ViewMan ? this.IndexOf((ViewMan)value) : -1; }
		void IList.Insert(int index, object value) { this.Insert(index, (ViewMan)value); }
		void IList.Remove(object value) { if (value is ViewMan) this.Remove((ViewMan)value); }
		void ICollection.CopyTo(Array array, int index) { Array.Copy(this.items, 0, array, index, this.count); }
		IEnumerator IEnumerable.GetEnumerator() { return this.GetEnumerator(); }
		#endregion

		/// <summary>
		/// Iterates the owner's live array without copying and starts before index 0.
		/// </summary>
		private sealed class Enumerator : IViewManEnumerator
		{
			private readonly ViewManCollList list;
			private readonly int version;
			private int index;

			internal Enumerator(ViewManCollList list)
			{
				this.list = list;
				// From here, any change that bumps the owner's version makes MoveNext throw.
				this.version = list.version;
				this.index = -1;
			}

			public ViewMan Current
			{
				get
				{
					// Valid only between a successful MoveNext and the end.
					if (this.index < 0 || this.index >= this.list.count) throw new InvalidOperationException();
					return this.list.items[this.index];
				}
			}

			object IEnumerator.Current { get { return this.Current; } }

			public bool MoveNext()
			{
				if (this.version != this.list.version) throw new InvalidOperationException("The list was changed.");
				return ++this.index < this.list.count;
			}

			/// <summary>
			/// Resets the position but not the saved version, so a modified list still throws.
			/// </summary>
			public void Reset() { this.index = -1; }
		}
	}
}
