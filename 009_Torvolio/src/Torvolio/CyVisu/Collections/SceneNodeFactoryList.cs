/*
 * A growable list of ISceneNodeFactory references that keeps its backing array, element count and
 * uniqueness flag together in one nested Data object. Every list operation reads and writes that
 * Data, growing the array through EnsureCapacity or SetCapacity. The enumerator and the read-only
 * wrapper hold the same Data instance rather than a copy. When the uniqueness flag is on, each
 * insert path checks values by reference before anything changes. ReadOnly returns a view whose
 * mutating members throw NotSupportedException, while changes made through the original list stay
 * visible in it.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using NineRays.Obfuscator;

namespace Torvolio.CyVisu.Collections
{
	/// <summary>
	/// Only slots below Count hold elements. Clear, RemoveAt and RemoveRange null the slots they
	/// vacate, so the tail of Items past Count stays null.
	/// </summary>
	[Serializable]
	public class SceneNodeFactoryList : ISceneNodeFactoryList, ISceneNodeFactoryCollection, IList, ICollection, IEnumerable, ICloneable
	{
		/// <summary>
		/// Starts empty with room for Data.DefaultCapacity (16) items before the first growth.
		/// </summary>
		public SceneNodeFactoryList()
		{
			_data = new Data();
			_data.Items = new ISceneNodeFactory[Data.DefaultCapacity];
		}

		/// <summary>
		/// A capacity of 0 is accepted and gives an empty array; the first Add then grows it to
		/// DefaultCapacity because EnsureCapacity treats a zero-length array that way.
		/// </summary>
		public SceneNodeFactoryList(int capacity)
		{
			if (capacity < 0)
			{
				throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
			}
			_data = new Data();
			_data.Items = new ISceneNodeFactory[capacity];
		}

		/// <summary>
		/// The new Data has IsUnique off, so CopyFrom copies the source without duplicate checks
		/// and the source's flag is not carried over.
		/// </summary>
		public SceneNodeFactoryList(SceneNodeFactoryList collection)
		{
			if (collection == null)
			{
				throw new BaseArgumentNullException("collection");
			}
			_data = new Data();
			_data.Items = new ISceneNodeFactory[collection.Count];
			CopyFrom(collection._data.Items, collection.Count);
		}

		public SceneNodeFactoryList(ISceneNodeFactory[] array)
		{
			if (array == null)
			{
				throw new BaseArgumentNullException("array");
			}
			_data = new Data();
			_data.Items = new ISceneNodeFactory[array.Length];
			CopyFrom(array, array.Length);
		}

		private SceneNodeFactoryList(Data data)
		{
			_data = data;
		}

		public virtual int Capacity
		{
			get { return _data.Items.Length; }
			// If the array is not already empty, setting 0 on an empty list leaves DefaultCapacity
			// slots rather than none, because SetCapacity treats zero that way.
			set
			{
				if (value < _data.Count)
				{
					throw new BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");
				}
				_data.SetCapacity(value);
			}
		}

		public int Count
		{
			get { return _data.Count; }
		}

		public virtual bool IsFixedSize
		{
			get { return false; }
		}

		public virtual bool IsReadOnly
		{
			get { return false; }
		}

		public bool IsSynchronized
		{
			get { return false; }
		}

		public virtual bool IsUnique
		{
			get { return _data.IsUnique; }
			// Turning the flag on first scans existing items and throws if any duplicate is
			// present, leaving the flag off. Turning it off needs no check.
			set
			{
				if (value == _data.IsUnique)
				{
					return;
				}
				if (value)
				{
					VerifyValues();
				}
				_data.IsUnique = value;
			}
		}

		public virtual ISceneNodeFactory this[int index]
		{
			get
			{
				if (index < 0)
				{
					throw new BaseArgumentOutOfRangeException("index", index, "SceneNodeFactoryCollection.get[]: Argument cannot be negative.");
				}
				if (index >= _data.Count)
				{
					throw new BaseArgumentOutOfRangeException("index", index, "SceneNodeFactoryCollection.get[]: Argument must be less than Count.");
				}
				return _data.Items[index];
			}
			set
			{
				if (index < 0)
				{
					throw new BaseArgumentOutOfRangeException("index", index, "SceneNodeFactoryCollection.set[]: Argument cannot be negative.");
				}
				if (index >= _data.Count)
				{
					throw new BaseArgumentOutOfRangeException("index", index, "SceneNodeFactoryCollection.set[]: Argument must be less than Count.");
				}
				// With IsUnique on, writing back the element that is already at this index passes.
				// Writing a reference held at another index throws.
				if (_data.IsUnique)
				{
					VerifyValue(value, index);
				}
				_data.Items[index] = value;
			}
		}

		/// <summary>
		/// The casts throw InvalidCastException for an object that is not an ISceneNodeFactory;
		/// null passes through.
		/// </summary>
		object IList.this[int index]
		{
            get { return this[index]; }
			set { this[index] = (ISceneNodeFactory)value; }
		}

		/// <summary>
		/// This is the shared Data object, so a read-only view and its source list lock on the same
		/// instance.
		/// </summary>
		public object SyncRoot
		{
			get { return _data; }
		}

		/// <summary>
		/// Returns the new element's index. For example, with Count 3 the value goes to slot 3, the
		/// post-increment returns 3 and Count becomes 4.
		/// </summary>
		public virtual int Add(ISceneNodeFactory value)
		{
			if (_data.IsUnique)
			{
				VerifyValue(value);
			}
			int count = _data.Count;
			if (count == _data.Items.Length)
			{
				_data.EnsureCapacity(count + 1);
			}
			_data.Items[count] = value;
			return _data.Count++;
		}

		int IList.Add(object value)
		{
            return Add((ISceneNodeFactory)value);
		}

		/// <summary>
		/// Elements are appended in order. With IsUnique on, every value is checked before any is
		/// copied, so a duplicate leaves the list unchanged.
		/// </summary>
		public virtual void AddRange(SceneNodeFactoryList collection)
		{
			if (collection == null)
			{
				throw new BaseArgumentNullException("collection");
			}
			CopyFrom(collection._data.Items, collection.Count);
		}

		public virtual void AddRange(ISceneNodeFactory[] array)
		{
			if (array == null)
			{
				throw new BaseArgumentNullException("array");
			}
			CopyFrom(array, array.Length);
		}

		/// <summary>
		/// The first Count items must already be sorted by the same comparer. As with
		/// Array.BinarySearch, a miss returns the bitwise complement of the insertion point.
		/// </summary>
		public int BinarySearch(ISceneNodeFactory value, IComparer comparer)
		{
			return Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
		}

		public int BinarySearch(int index, int count, ISceneNodeFactory value, IComparer comparer)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			}
			if (count < 0)
			{
				throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			}
			// The range is checked against Count, not Capacity, so unused slots are never
			// searched.
			if (index + count > _data.Count)
			{
				throw new ArgumentException("Arguments denote invalid range of elements.");
			}
			return Array.BinarySearch(_data.Items, index, count, value, comparer);
		}

		/// <summary>
		/// Capacity is kept; only the used slots are nulled.
		/// </summary>
		public virtual void Clear()
		{
			if (_data.Count == 0)
			{
				return;
			}
			Array.Clear(_data.Items, 0, _data.Count);
			_data.Count = 0;
		}

		/// <summary>
		/// The copy gets its own Data with capacity equal to Count and the same IsUnique flag. The
		/// element references themselves are shared.
		/// </summary>
		public virtual object Clone()
		{
			SceneNodeFactoryList collection = new SceneNodeFactoryList(_data.Count);
			Array.Copy(_data.Items, 0, collection._data.Items, 0, _data.Count);
			collection._data.Count = _data.Count;
			collection._data.IsUnique = _data.IsUnique;
			return collection;
		}

		public bool Contains(ISceneNodeFactory value)
		{
			return IndexOf(value) >= 0;
		}

		bool IList.Contains(object value)
		{
            return Contains((ISceneNodeFactory)value);
		}

		public void CopyTo(ISceneNodeFactory[] array)
		{
            ((ICollection)this).CopyTo(array, 0);
		}

		public void CopyTo(ISceneNodeFactory[] array, int arrayIndex)
		{
            ((ICollection)this).CopyTo(array, arrayIndex);
		}

		/// <summary>
		/// With Count 0 and arrayIndex 0, any one-dimensional array is accepted, including a
		/// zero-length one.
		/// </summary>
		void ICollection.CopyTo(Array array, int arrayIndex)
		{
			_data.CheckTargetArray(array, arrayIndex);
			Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
		}

		/// <summary>
		/// The enumerator reads the live Data, so changes to the list are visible to it and are
		/// checked in MoveNext.
		/// </summary>
		public ISceneNodeFactoryEnumerator GetEnumerator()
		{
			return new SceneNodeFactoryEnumerator(_data);
		}

        IEnumerator IEnumerable.GetEnumerator()
        {
            return (IEnumerator)GetEnumerator();
        }

        /// <summary>
        /// Matching uses reference equality on the interface type and returns the first match.
        /// Searching for null finds the first null element.
        /// </summary>
        public int IndexOf(ISceneNodeFactory value)
		{
			int count = _data.Count;
			ISceneNodeFactory[] items = _data.Items;
			if (value == null)
			{
				for (int i = 0; i < count; i++)
				{
					if (items[i] == null)
					{
						return i;
					}
				}
				return -1;
			}
			for (int j = 0; j < count; j++)
			{
				if (value == items[j])
				{
					return j;
				}
			}
			return -1;
		}

		int IList.IndexOf(object value)
		{
            return IndexOf((ISceneNodeFactory)value);
		}

		/// <summary>
		/// Later items shift right by one. For example, inserting at 1 into [A,B,C] moves B and C
		/// to slots 2 and 3. Inserting at index Count appends.
		/// </summary>
		public virtual void Insert(int index, ISceneNodeFactory value)
		{
			int count = _data.Count;
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			}
			if (index > count)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");
			}
			if (_data.IsUnique)
			{
				VerifyValue(value);
			}
			if (count == _data.Items.Length)
			{
				_data.EnsureCapacity(count + 1);
			}
			if (index < count)
			{
				Array.Copy(_data.Items, index, _data.Items, index + 1, count - index);
			}
			_data.Items[index] = value;
			_data.Count++;
		}

		void IList.Insert(int index, object value)
		{
            Insert(index, (ISceneNodeFactory)value);
		}

		/// <summary>
		/// The view wraps the same Data, not a copy, so later changes to the original list show
		/// through it.
		/// </summary>
		public static SceneNodeFactoryList ReadOnly(SceneNodeFactoryList collection)
		{
			if (collection == null)
			{
				throw new BaseArgumentNullException("collection");
			}
			return new ReadOnlySceneNodeFactoryList(collection._data);
		}

		/// <summary>
		/// Removes only the first matching reference and does nothing when there is no match.
		/// </summary>
		public void Remove(ISceneNodeFactory value)
		{
			int index = IndexOf(value);
			if (index >= 0)
			{
				RemoveAt(index);
			}
		}

		void IList.Remove(object value)
		{
            Remove((ISceneNodeFactory)value);
		}

		public virtual void RemoveAt(int index)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			}
			if (index >= _data.Count)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
			}
			// Count is reduced first, so lastIndex is the index of the last item before removal; that
			// slot is cleared afterwards.
			int lastIndex = --_data.Count;
			ISceneNodeFactory[] items = _data.Items;
			if (index < lastIndex)
			{
				Array.Copy(items, index + 1, items, index, lastIndex - index);
			}
			// Nulling the vacated slot keeps the array from holding a reference to the removed
			// object.
			items[lastIndex] = null;
		}

		public virtual void RemoveRange(int index, int count)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			}
			if (count < 0)
			{
				throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			}
			if (index + count > _data.Count)
			{
				throw new ArgumentException("Arguments denote invalid range of elements.");
			}
			if (count == 0)
			{
				return;
			}
			// For example, with Count 10, index 2 and count 3: Count becomes 7, items 5 to 9 move
			// to 2 to 6, and slots 7 to 9 are nulled.
			_data.Count -= count;
			if (index < _data.Count)
			{
				Array.Copy(_data.Items, index + count, _data.Items, index, _data.Count - index);
			}
			Array.Clear(_data.Items, _data.Count, count);
		}

		public virtual void Reverse()
		{
			if (_data.Count <= 1)
			{
				return;
			}
			Array.Reverse(_data.Items, 0, _data.Count);
		}

		public virtual void Reverse(int index, int count)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			}
			if (count < 0)
			{
				throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			}
			if (index + count > _data.Count)
			{
				throw new ArgumentException("Arguments denote invalid range of elements.");
			}
			// A range of zero or one item is already in its final order.
			if (count <= 1 || _data.Count <= 1)
			{
				return;
			}
			Array.Reverse(_data.Items, index, count);
		}

		/// <summary>
		/// With no comparer, Array.Sort uses the elements' own IComparable implementation and
		/// throws InvalidOperationException if they do not provide one.
		/// </summary>
		public virtual void Sort()
		{
			if (_data.Count <= 1)
			{
				return;
			}
			Array.Sort(_data.Items, 0, _data.Count);
		}

		public virtual void Sort(IComparer comparer)
		{
			if (_data.Count <= 1)
			{
				return;
			}
			Array.Sort(_data.Items, 0, _data.Count, comparer);
		}

		public virtual void Sort(int index, int count, IComparer comparer)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			}
			if (count < 0)
			{
				throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			}
			if (index + count > _data.Count)
			{
				throw new ArgumentException("Arguments denote invalid range of elements.");
			}
			if (count <= 1 || _data.Count <= 1)
			{
				return;
			}
			Array.Sort(_data.Items, index, count, comparer);
		}

		/// <summary>
		/// The result has exactly Count slots, independent of Capacity.
		/// </summary>
		public ISceneNodeFactory[] ToArray()
		{
			ISceneNodeFactory[] array = new ISceneNodeFactory[_data.Count];
			Array.Copy(_data.Items, array, _data.Count);
			return array;
		}

		/// <summary>
		/// An empty list ends up with DefaultCapacity slots unless its array is already empty,
		/// because SetCapacity treats zero that way.
		/// </summary>
		public virtual void TrimToSize()
		{
			_data.SetCapacity(_data.Count);
		}

		/// <summary>
		/// Shared by the copying constructors and both AddRange overloads. With IsUnique on, each
		/// value is checked against the current contents and against earlier values in the same
		/// range before any copy. Because of this, a failure leaves the list unchanged.
		/// </summary>
		private void CopyFrom(ISceneNodeFactory[] values, int count)
		{
			if (count == 0)
			{
				return;
			}
			if (_data.IsUnique)
			{
				for (int i = 0; i < count; i++)
				{
					VerifyValue(values[i]);
					// A value met earlier in the same range is a duplicate as well.
					if (Array.IndexOf(values, values[i], 0, i) >= 0)
					{
						throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
					}
				}
			}
			if (_data.Count + count > _data.Items.Length)
			{
				_data.EnsureCapacity(_data.Count + count);
			}
			Array.Copy(values, 0, _data.Items, _data.Count, count);
			_data.Count += count;
		}

		/// <summary>
		/// Walks from the end and compares each item's first occurrence with its own position. For
		/// example, with [A,B,A] at i=2, IndexOf(A) is 0, so the method throws.
		/// </summary>
		private void VerifyValues()
		{
			ISceneNodeFactory[] items = _data.Items;
			for (int i = _data.Count - 1; i > 0; i--)
			{
				if (IndexOf(items[i]) < i)
				{
					throw new InvalidOperationException("Collection cannot contain duplicate elements.");
				}
			}
		}

		private void VerifyValue(ISceneNodeFactory value)
		{
			if (IndexOf(value) >= 0)
			{
				throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
			}
		}

		/// <summary>
		/// Used by the indexer setter so that an element may be assigned to its own slot.
		/// </summary>
		private void VerifyValue(ISceneNodeFactory value, int index)
		{
			int existingIndex = IndexOf(value);
			if (existingIndex >= 0 && existingIndex != index)
			{
				throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
			}
		}

		[NotObfuscate]
		private readonly Data _data;

		/// <summary>
		/// Holds all of the list's state. It is shared by the list, its enumerators and any
		/// read-only views.
		/// </summary>
		[Serializable]
		[NotObfuscate]
		private sealed class Data
		{
			[NotObfuscate]
			public const int DefaultCapacity = 16;

			[NotObfuscate]
			public ISceneNodeFactory[] Items;

			[NotObfuscate]
			public int Count;

			[NotObfuscate]
			public bool IsUnique;

			/// <summary>
			/// Throws before any copy if the target array is null, multidimensional, or too small
			/// from arrayIndex onward. For example, Count 3 into a length-4 array is accepted at
			/// arrayIndex 1 but not at arrayIndex 2.
			/// </summary>
			public void CheckTargetArray(Array array, int arrayIndex)
			{
				if (array == null)
				{
					throw new BaseArgumentNullException("array");
				}
				if (array.Rank > 1)
				{
					throw new ArgumentException("Argument cannot be multidimensional.", "array");
				}
				if (arrayIndex == 0 && Count == 0)
				{
					return;
				}
				if (arrayIndex < 0)
				{
					throw new BaseArgumentOutOfRangeException("arrayIndex", arrayIndex, "Argument cannot be negative.");
				}
				if (arrayIndex >= array.Length)
				{
					throw new ArgumentException("Argument must be less than array length.", "arrayIndex");
				}
				if (Count > array.Length - arrayIndex)
				{
					throw new ArgumentException("Argument section must be large enough for collection.", "array");
				}
			}

			/// <summary>
			/// Doubles the array, or uses 16 when it is empty, and falls back to the minimum if
			/// doubling is not enough. For example, length 16 with minimum 17 gives 32, and length
			/// 4 with minimum 10 gives 10.
			/// </summary>
			public void EnsureCapacity(int minimum)
			{
				int capacity = ((Items.Length != 0) ? (Items.Length * 2) : DefaultCapacity);
				if (capacity < minimum)
				{
					capacity = minimum;
				}
				SetCapacity(capacity);
			}

			/// <summary>
			/// Only the first Count items are copied, so the caller must pass a capacity of at
			/// least Count. The Capacity setter checks this, and EnsureCapacity only grows.
			/// </summary>
			public void SetCapacity(int capacity)
			{
				if (capacity == Items.Length)
				{
					return;
				}
				if (capacity == 0)
				{
					Items = new ISceneNodeFactory[DefaultCapacity];
					return;
				}
				ISceneNodeFactory[] destinationArray = new ISceneNodeFactory[capacity];
				Array.Copy(Items, destinationArray, Count);
				Items = destinationArray;
			}
		}

		/// <summary>
		/// Remembers the Count seen at creation or Reset and treats any later change of Count as an
		/// invalidating modification.
		/// </summary>
		[Serializable]
		private sealed class SceneNodeFactoryEnumerator : ISceneNodeFactoryEnumerator, IEnumerator
		{
			internal SceneNodeFactoryEnumerator(Data data)
			{
				_data = data;
				_version = data.Count;
				_index = -1;
			}

			public ISceneNodeFactory Current
			{
				get
				{
					// Throws before the first MoveNext and after MoveNext has returned false.
					if (_index < 0 || _index >= _data.Count)
					{
						throw new InvalidOperationException("Enumerator is not on a collection element.");
					}
					return _data.Items[_index];
				}

			}

            object IEnumerator.Current
            {
                get { return Current; }
            }

			/// <summary>
			/// Stops after the number of items counted at the start. Once _index passes the end,
			/// further calls keep returning false.
			/// </summary>
			public bool MoveNext()
			{
				if (_version != _data.Count)
				{
					throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
				}
				return ++_index < _version;
			}

			public void Reset()
			{
				_version = _data.Count;
				_index = -1;
			}

			private readonly Data _data;

			private int _version;

			private int _index;
		}

		/// <summary>
		/// Reads pass through to the base class, and every mutating member throws
		/// NotSupportedException. The explicit IList members route through these overrides and
		/// throw too. Remove throws only when the value is found, because it calls RemoveAt only on
		/// a match.
		/// </summary>
		private sealed class ReadOnlySceneNodeFactoryList : SceneNodeFactoryList
		{
			public ReadOnlySceneNodeFactoryList(Data data) : base(data)
			{
			}

			public override int Capacity
			{
				get { return base.Capacity; }
				set { throw new NotSupportedException("Read-only collections cannot be modified."); }
			}

			public override bool IsFixedSize
			{
				get { return true; }
			}

			public override bool IsReadOnly
			{
				get { return true; }
			}

			public override bool IsUnique
			{
				get { return base.IsUnique; }
				set { throw new NotSupportedException("Read-only collections cannot be modified."); }
			}

			public override ISceneNodeFactory this[int index]
			{
                get { return base[index]; }
                set { throw new NotSupportedException("Read-only collections cannot be modified."); }
			}

			public override int Add(ISceneNodeFactory value)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void AddRange(SceneNodeFactoryList collection)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void AddRange(ISceneNodeFactory[] array)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Clear()
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Copies the elements into a new Data and wraps that copy read-only, so the clone no
			/// longer follows the source list.
			/// </summary>
			public override object Clone()
			{
				return new ReadOnlySceneNodeFactoryList(((SceneNodeFactoryList)base.Clone())._data);
			}

			public override void Insert(int index, ISceneNodeFactory value)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void RemoveAt(int index)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void RemoveRange(int index, int count)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Reverse()
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Reverse(int index, int count)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Sort()
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Sort(IComparer comparer)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Sort(int index, int count, IComparer comparer)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void TrimToSize()
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}
		}
	}
}
