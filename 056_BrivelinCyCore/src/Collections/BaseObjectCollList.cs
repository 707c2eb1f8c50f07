/*
 * Keeps IBaseObject elements in a growable array of which only the first count slots are in use.
 * Every change goes through CheckWritable, and Add, Insert and the indexer setter enforce IsUnique
 * by a linear IndexOf that compares with object.Equals. Clone and ReadOnly copy the array, so a
 * read-only list is a separate snapshot, not a view of its source. The enumerator reads the list's
 * live array and throws once the element count differs from the count it started with.
 */
using System;
using System.Collections;
using Torvolio.CyCore;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// Enumerates the elements of a <see cref="BaseObjectCollList"/>.
	/// </summary>
	public interface IIBaseObjectEnumerator : IEnumerator
	{
		/// <summary>
		/// Hides the object-typed Current of IEnumerator, so callers of the typed GetEnumerator get
		/// elements without a cast.
		/// </summary>
		new IBaseObject Current { get; }
	}

	/// <summary>
	/// A typed list of <see cref="IBaseObject"/> elements. With <see cref="IsUnique"/> set, an element is held only once.
	/// </summary>
	[Serializable]
	public class BaseObjectCollList : IList, ICollection, IEnumerable, ICloneable
	{
		/// <summary>
		/// Slots at and after count are kept null by Clear, RemoveAt and RemoveRange, so removed
		/// elements hold no reference.
		/// </summary>
		private IBaseObject[] items;
		private int count;
		private bool isUnique;
		private bool isReadOnly;
		[NonSerialized]
		private object tag;

		public BaseObjectCollList() : this(16) { }

		public BaseObjectCollList(int capacity)
		{
			// A capacity of zero or below is raised to 1.
			this.items = new IBaseObject[capacity < 1 ? 1 : capacity];
		}

		public BaseObjectCollList(BaseObjectCollList collection) : this(collection != null ? collection.Count : 16)
		{
			if (collection != null)
			{
				// The unique flag is copied before the elements are added, so each one is checked
				// against it; a source that was unique adds without error.
				this.isUnique = collection.isUnique;
				this.AddRange(collection);
			}
		}

		public BaseObjectCollList(IBaseObject[] array) : this(array != null ? array.Length : 16)
		{
			if (array != null)
			{
				this.AddRange(array);
			}
		}

		public virtual int Capacity
		{
			get { return this.items.Length; }
			set
			{
				// Shrinking below the number of elements held throws; a value below 1 still gives
				// a one-slot array.
				if (value < this.count) throw new ArgumentOutOfRangeException("Capacity");
				IBaseObject[] newItems = new IBaseObject[value < 1 ? 1 : value];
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
				// Only turning the flag on checks the elements: IndexOf finds each element's first
				// occurrence, so [a, b, a] throws at index 2, where IndexOf(a) is 0, and the flag
				// stays unchanged.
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

		/// <summary>
		/// The element with the identity (null if the list holds none).
		/// </summary>
		public virtual IBaseObject this[Guid objectGuid]
		{
			get
			{
				for (int i = 0; i < this.count; i++)
				{
					// A linear search that skips null slots; the first element with that
					// ObjectGuid is returned.
					if (this.items[i] != null && this.items[i].ObjectGuid == objectGuid) return this.items[i];
				}
				return null;
			}
		}

		public virtual IBaseObject this[int index]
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
				// Putting an element back at the index it already holds is allowed; the same
				// element elsewhere in the list is refused.
				if (this.isUnique && this.IndexOf(value) >= 0 && this.IndexOf(value) != index) throw new NotSupportedException("The list holds this element already.");
				this.items[index] = value;
			}
		}

		public virtual int Add(IBaseObject value)
		{
			this.CheckWritable();
			if (this.isUnique && this.IndexOf(value) >= 0) throw new NotSupportedException("The list holds this element already.");
			this.EnsureCapacity(this.count + 1);
			this.items[this.count] = value;
			// Returns the new element's index, then counts it.
			return this.count++;
		}

		public virtual void AddRange(BaseObjectCollList collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");
			// Takes a snapshot of the source, so adding a list to itself adds each element once
			// instead of running on while the list grows.
			IBaseObject[] values = collection.ToArray();
			foreach (IBaseObject value in values) this.Add(value);
		}

		public virtual void AddRange(IBaseObject[] array)
		{
			if (array == null) throw new ArgumentNullException("array");
			foreach (IBaseObject value in array) this.Add(value);
		}

		public virtual void Clear()
		{
			this.CheckWritable();
			Array.Clear(this.items, 0, this.count);
			this.count = 0;
		}

		/// <summary>
		/// Disposes every element that is disposable, then empties the list.
		/// </summary>
		public virtual void ClearAndDispose()
		{
			foreach (IBaseObject value in this.ToArray())
			{
				IDisposable disposable = value as IDisposable;
				if (disposable != null) disposable.Dispose();
			}
			this.Clear();
		}

		public bool Contains(IBaseObject value) { return this.IndexOf(value) >= 0; }

		public int IndexOf(IBaseObject value)
		{
			for (int i = 0; i < this.count; i++)
			{
				// object.Equals calls the element's own Equals when both are non-null, so a type
				// that overrides Equals decides what counts as a duplicate; a null value matches
				// the first null slot.
				if (object.Equals(this.items[i], value)) return i;
			}
			return -1;
		}

		public virtual void Insert(int index, IBaseObject value)
		{
			this.CheckWritable();
			// The upper bound is count + 1, so an index equal to count appends.
			this.CheckIndex(index, this.count + 1);
			if (this.isUnique && this.IndexOf(value) >= 0) throw new NotSupportedException("The list holds this element already.");
			this.EnsureCapacity(this.count + 1);
			// Shifts the tail one slot right; for example, with count 3 and index 1, items 1..2
			// move to 2..3.
			Array.Copy(this.items, index, this.items, index + 1, this.count - index);
			this.items[index] = value;
			this.count++;
		}

		public virtual void Remove(IBaseObject value)
		{
			int index = this.IndexOf(value);
			if (index >= 0) this.RemoveAt(index);
		}

		public virtual void RemoveAt(int index)
		{
			this.CheckWritable();
			this.CheckIndex(index, this.count);
			// Count drops first, so count - index is the number of slots after the removed one,
			// and the freed last slot is cleared afterwards.
			this.count--;
			Array.Copy(this.items, index + 1, this.items, index, this.count - index);
			this.items[this.count] = default(IBaseObject);
		}

		public virtual void RemoveRange(int index, int count)
		{
			this.CheckWritable();
			// For example, with count 5, RemoveRange(1, 2) moves items 3..4 to 1..2, clears slots
			// 3..4 and leaves count 3.
			if (index < 0 || count < 0 || index + count > this.count) throw new ArgumentOutOfRangeException("index");
			Array.Copy(this.items, index + count, this.items, index, this.count - index - count);
			Array.Clear(this.items, this.count - count, count);
			this.count -= count;
		}

		public virtual void Reverse()
		{
			this.CheckWritable();
			Array.Reverse(this.items, 0, this.count);
		}

		public virtual void Sort(IComparer comparer)
		{
			this.CheckWritable();
			// Sorts only the used slots; a null comparer sorts by the elements' IComparable
			// implementation.
			Array.Sort(this.items, 0, this.count, comparer);
		}

		public virtual void Sort() { this.Sort(null); }

		public IBaseObject[] ToArray()
		{
			IBaseObject[] array = new IBaseObject[this.count];
			Array.Copy(this.items, array, this.count);
			return array;
		}

		public void CopyTo(IBaseObject[] array) { this.CopyTo(array, 0); }

		public void CopyTo(IBaseObject[] array, int arrayIndex) { Array.Copy(this.items, 0, array, arrayIndex, this.count); }

		public virtual void TrimToSize() { this.Capacity = this.count; }

		/// <summary>
		/// A shallow copy: the new list holds the same elements.
		/// </summary>
		public virtual object Clone()
		{
			BaseObjectCollList clone = (BaseObjectCollList)this.MemberwiseClone();
			// The array is copied, so adding to or removing from the clone leaves this list
			// unchanged. The tag and the unique flag come along with MemberwiseClone, and the
			// read-only flag is reset so that a clone is always writable.
			clone.items = (IBaseObject[])this.items.Clone();
			clone.isReadOnly = false;
			return clone;
		}

		/// <summary>
		/// A deep copy: elements that can clone themselves are cloned.
		/// </summary>
		public virtual BaseObjectCollList Copy()
		{
			BaseObjectCollList copy = (BaseObjectCollList)this.Clone();
			for (int i = 0; i < copy.count; i++)
			{
				// Elements that are not ICloneable stay shared between the copy and this list.
				ICloneable element = (object)copy.items[i] as ICloneable;
				if (element != null) copy.items[i] = (IBaseObject)element.Clone();
			}
			return copy;
		}

		public static BaseObjectCollList ReadOnly(BaseObjectCollList collection)
		{
			if (collection == null) throw new ArgumentNullException("collection");
			// The result is a separate read-only copy, so later changes to the source do not show
			// in it.
			BaseObjectCollList readOnly = (BaseObjectCollList)collection.Clone();
			readOnly.isReadOnly = true;
			return readOnly;
		}

		public IIBaseObjectEnumerator GetEnumerator() { return new Enumerator(this); }

		private void EnsureCapacity(int minimum)
		{
			// Grows to double the array length, or to minimum if that is larger; for example, 16
			// full slots plus one more element gives 32.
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
		object IList.this[int index] { get { return this[index]; } set { this[index] = (IBaseObject)value; } }
		int IList.Add(object value) { return this.Add((IBaseObject)value); }
		/// <summary>
		/// A value that is not an IBaseObject, null included, is reported as absent instead of
		/// failing the cast.
		/// </summary>
		bool IList.Contains(object value) { return value is IBaseObject && this.Contains((IBaseObject)value); }
		int IList.IndexOf(object value) { return value is IBaseObject ? this.IndexOf((IBaseObject)value) : -1; }
		void IList.Insert(int index, object value) { this.Insert(index, (IBaseObject)value); }
		void IList.Remove(object value) { if (value is IBaseObject) this.Remove((IBaseObject)value); }
		void ICollection.CopyTo(Array array, int index) { Array.Copy(this.items, 0, array, index, this.count); }
		IEnumerator IEnumerable.GetEnumerator() { return this.GetEnumerator(); }
		#endregion

		private sealed class Enumerator : IIBaseObjectEnumerator
		{
			private readonly BaseObjectCollList list;
			// The list's count when enumeration began, as the program's other typed lists keep it: only a
			// change in the number of elements invalidates the enumerator.
			private readonly int count;
			private int index;

			internal Enumerator(BaseObjectCollList list)
			{
				this.list = list;
				this.count = list.count;
				this.index = -1;
			}

			public IBaseObject Current
			{
				get
				{
					// Checks against the list's current count, so reading Current before the first
					// MoveNext or after the last one throws.
					if (this.index < 0 || this.index >= this.list.count) throw new InvalidOperationException();
					return this.list.items[this.index];
				}
			}

			object IEnumerator.Current { get { return this.Current; } }

			public bool MoveNext()
			{
				if (this.count != this.list.count) throw new InvalidOperationException("The list was changed.");
				// Returns false once the index passes the last element.
				return ++this.index < this.list.count;
			}

			/// <summary>
			/// Reset keeps the starting count, so a list whose count changed still throws on the
			/// next MoveNext.
			/// </summary>
			public void Reset() { this.index = -1; }
		}
	}
}
