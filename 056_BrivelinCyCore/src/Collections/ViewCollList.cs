/*
 * Holds IView references in a resizable array where only the first count slots count, and can
 * refuse duplicates or be frozen read-only. Changes pass through CheckWritable, then index or
 * uniqueness checks, then the array edit and a version increment. The nested Enumerator compares
 * that increment on each MoveNext so iteration stops with an exception after any change. Lookups
 * are linear: IndexOf compares with object.Equals, and GetByKey matches on ViewGuid. Clone, Copy
 * and ReadOnly each give an independent array built from MemberwiseClone.
 */
using System;
using System.Collections;
using Torvolio.CyCore;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// Enumerates the elements of a <see cref="ViewCollList"/>.
	/// </summary>
	public interface IIViewEnumerator : IEnumerator
	{
		new IView Current { get; }
	}

	/// <summary>
	/// A typed list of <see cref="IView"/> elements. With <see cref="IsUnique"/> set, an element is held only once.
	/// </summary>
	[Serializable]
	public class ViewCollList : IList, ICollection, IEnumerable, ICloneable
	{
		/// <summary>
		/// Live elements occupy slots 0..count-1. Freed slots are set to null so removed views are
		/// not kept reachable.
		/// </summary>
		private IView[] items;
		private int count;
		private bool isUnique;
		private bool isReadOnly;
		/// <summary>
		/// Incremented on content changes. It is not serialized and so is zero after
		/// deserialization.
		/// </summary>
		[NonSerialized]
		private int version;
		[NonSerialized]
		private object tag;

		public ViewCollList() : this(16) { }

		/// <summary>
		/// Capacity is at least 1, so the doubling in EnsureCapacity always has a length to double.
		/// </summary>
		public ViewCollList(int capacity)
		{
			this.items = new IView[capacity < 1 ? 1 : capacity];
		}

		/// <summary>
		/// Copies the uniqueness rule before filling, so the copy checks as it adds. The copy
		/// starts writable. A null argument gives an empty list of capacity 16.
		/// </summary>
		public ViewCollList(ViewCollList collection) : this(collection != null ? collection.Count : 16)
		{
			if (collection != null)
			{
				this.isUnique = collection.isUnique;
				this.AddRange(collection);
			}
		}

		/// <summary>
		/// Uniqueness is off for an array source, so any duplicates in it are kept.
		/// </summary>
		public ViewCollList(IView[] array) : this(array != null ? array.Length : 16)
		{
			if (array != null)
			{
				this.AddRange(array);
			}
		}

		public virtual int Capacity
		{
			get { return this.items.Length; }
			// Only the live slots are copied to the new array. A value below Count throws, and 0
			// on an empty list gives length 1. Version is left alone.
			set
			{
				if (value < this.count) throw new ArgumentOutOfRangeException("Capacity");
				IView[] newItems = new IView[value < 1 ? 1 : value];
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
				// Scans only when turning the rule on. IndexOf finds the first equal slot, so a
				// mismatch reveals an earlier duplicate. In [a, b, a], slot 2 maps to 0, and the
				// exception leaves the flag off.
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

		public virtual IView this[int index]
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
				// Re-storing an element equal to this slot's own element passes; an equal element
				// at another slot throws. In [a, b], [0] = a passes and [1] = a throws.
				if (this.isUnique && this.IndexOf(value) >= 0 && this.IndexOf(value) != index) throw new NotSupportedException("The list holds this element already.");
				this.items[index] = value;
				this.version++;
			}
		}

		public virtual int Add(IView value)
		{
			this.CheckWritable();
			if (this.isUnique && this.IndexOf(value) >= 0) throw new NotSupportedException("The list holds this element already.");
			// At full capacity the array doubles first, for example 16 to 32. The return value is
			// the new element's index, read before the increment.
			this.EnsureCapacity(this.count + 1);
			this.items[this.count] = value;
			this.version++;
			return this.count++;
		}

		public virtual void AddRange(ViewCollList collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");
			// The source is copied out first, so a list added to itself gains its current elements
			// exactly once.
			IView[] values = collection.ToArray();
			foreach (IView value in values) this.Add(value);
		}

		public virtual void AddRange(IView[] array)
		{
			if (array == null) throw new ArgumentNullException("array");
			foreach (IView value in array) this.Add(value);
		}

		public virtual void Clear()
		{
			this.CheckWritable();
			// Releases the live references; the array length is unchanged.
			Array.Clear(this.items, 0, this.count);
			this.count = 0;
			this.version++;
		}

		public bool Contains(IView value) { return this.IndexOf(value) >= 0; }

		/// <summary>
		/// The view whose <see cref="IView.ViewGuid"/> is the key; null when none is.
		/// </summary>
		public IView GetByKey(Guid viewGuid)
		{
			// Linear scan that skips null entries. If several views share the Guid, the lowest
			// index wins.
			for (int i = 0; i < this.count; i++)
			{
				if (this.items[i] != null && this.items[i].ViewGuid == viewGuid) return this.items[i];
			}
			return null;
		}

		public int IndexOf(IView value)
		{
			for (int i = 0; i < this.count; i++)
			{
				// object.Equals tolerates null on either side, so null entries are findable.
				// Otherwise the view's Equals override decides.
				if (object.Equals(this.items[i], value)) return i;
			}
			return -1;
		}

		public virtual void Insert(int index, IView value)
		{
			this.CheckWritable();
			// Allowing index == Count makes Insert at the end act as an append.
			this.CheckIndex(index, this.count + 1);
			if (this.isUnique && this.IndexOf(value) >= 0) throw new NotSupportedException("The list holds this element already.");
			this.EnsureCapacity(this.count + 1);
			// Moves the tail up by one slot; Array.Copy copes with the overlap. Inserting at 1
			// into 3 elements moves slots 1..2 to 2..3.
			Array.Copy(this.items, index, this.items, index + 1, this.count - index);
			this.items[index] = value;
			this.count++;
			this.version++;
		}

		/// <summary>
		/// Only the first equal view is removed. If none matches, the call does nothing.
		/// </summary>
		public virtual void Remove(IView value)
		{
			int index = this.IndexOf(value);
			if (index >= 0) this.RemoveAt(index);
		}

		public virtual void RemoveAt(int index)
		{
			this.CheckWritable();
			this.CheckIndex(index, this.count);
			// Decrementing first makes count - index the length of the tail. Removing index 1 of 4
			// moves 2 views down and nulls slot 3.
			this.count--;
			Array.Copy(this.items, index + 1, this.items, index, this.count - index);
			this.items[this.count] = default(IView);
			this.version++;
		}

		public virtual void RemoveRange(int index, int count)
		{
			this.CheckWritable();
			// this.count is the list size because the parameter hides the field. With 5 elements,
			// index 1 and count 2, slots 3..4 shift to 1..2, then slots 3..4 are nulled, leaving
			// 3.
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
			// Only live slots are sorted. Without a comparer, the views' IComparable is used.
			Array.Sort(this.items, 0, this.count, comparer);
			this.version++;
		}

		public virtual void Sort() { this.Sort(null); }

		public IView[] ToArray()
		{
			IView[] array = new IView[this.count];
			Array.Copy(this.items, array, this.count);
			return array;
		}

		public void CopyTo(IView[] array) { this.CopyTo(array, 0); }

		/// <summary>
		/// Copies Count elements; a target array that is too short from arrayIndex makes Array.Copy
		/// throw.
		/// </summary>
		public void CopyTo(IView[] array, int arrayIndex) { Array.Copy(this.items, 0, array, arrayIndex, this.count); }

		public virtual void TrimToSize() { this.Capacity = this.count; }

		/// <summary>
		/// A shallow copy: the new list holds the same elements.
		/// </summary>
		public virtual object Clone()
		{
			ViewCollList clone = (ViewCollList)this.MemberwiseClone();
			// Each list gets its own array but the views are shared. isUnique and Tag come along,
			// and the result is writable.
			clone.items = (IView[])this.items.Clone();
			clone.isReadOnly = false;
			return clone;
		}

		/// <summary>
		/// A deep copy: elements that can clone themselves are cloned.
		/// </summary>
		public virtual ViewCollList Copy()
		{
			ViewCollList copy = (ViewCollList)this.Clone();
			for (int i = 0; i < copy.count; i++)
			{
				// Views without ICloneable, and null slots, are shared rather than cloned.
				ICloneable element = (object)copy.items[i] as ICloneable;
				if (element != null) copy.items[i] = (IView)element.Clone();
			}
			return copy;
		}

		public static ViewCollList ReadOnly(ViewCollList collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");
			// A snapshot, not a wrapper: later changes to collection are not reflected.
			ViewCollList readOnly = (ViewCollList)collection.Clone();
			readOnly.isReadOnly = true;
			return readOnly;
		}

		public IIViewEnumerator GetEnumerator() { return new Enumerator(this); }

		private void EnsureCapacity(int minimum)
		{
			// Growing to at least twice the length keeps repeated Adds from reallocating each
			// time.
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
		object IList.this[int index] { get { return this[index]; } set { this[index] = (IView)value; } }
		/// <summary>
		/// Objects that are not IView throw InvalidCastException at the cast.
		/// </summary>
		int IList.Add(object value) { return this.Add((IView)value); }
		/// <summary>
		/// The type test keeps foreign objects from throwing; null also fails it, so this returns
		/// false for null.
		/// </summary>
		bool IList.Contains(object value) { return value is IView && this.Contains((IView)value); }
		int IList.IndexOf(object value) { return value is IView ? this.IndexOf((IView)value) : -1; }
		void IList.Insert(int index, object value) { this.Insert(index, (IView)value); }
		void IList.Remove(object value) { if (value is IView) this.Remove((IView)value); }
		void ICollection.CopyTo(Array array, int index) { Array.Copy(this.items, 0, array, index, this.count); }
		IEnumerator IEnumerable.GetEnumerator() { return this.GetEnumerator(); }
		#endregion

		/// <summary>
		/// Walks the owner's array in place, starting before the first element.
		/// </summary>
		private sealed class Enumerator : IIViewEnumerator
		{
			private readonly ViewCollList list;
			private readonly int version;
			private int index;

			internal Enumerator(ViewCollList list)
			{
				this.list = list;
				// Mutations after this point change the owner's version, and the next MoveNext
				// throws.
				this.version = list.version;
				this.index = -1;
			}

			public IView Current
			{
				get
				{
					// Throws unless positioned on a live element.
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
			/// Keeps the captured version, so Reset does not make a changed list iterable again.
			/// </summary>
			public void Reset() { this.index = -1; }
		}
	}
}
