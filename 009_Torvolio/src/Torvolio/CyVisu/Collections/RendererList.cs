using System;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using NineRays.Obfuscator;

namespace Torvolio.CyVisu.Collections
{
	[Serializable]
	public class RendererList : IRendererList, IRendererCollection, System.Collections.IList, System.Collections.ICollection, System.Collections.IEnumerable, ICloneable
	{
		[NotObfuscate]
		readonly Data _data;

		/// <summary>
		/// Used by ReadOnlyRendererList to share an existing Data instead of allocating one.
		/// </summary>
		RendererList(Data data)
		{
			this._data = data;
		}

		/// <summary>
		/// Initializes a new instance of the RendererCollection class.
		/// </summary>
		public RendererList()
		{
			this._data = new Data();
			// A fresh list starts with DefaultCapacity slots.
			this._data.Items = new IRenderer[Data.DefaultCapacity];
		}

		/// <summary>
		/// Initializes a new instance of the RendererCollection class
		/// that has the specified initial capacity.
		/// </summary>
		/// <param name="capacity"></param>
		public RendererList(int capacity)
		{
			if (capacity < 0)
				throw new BaseArgumentOutOfRangeException(nameof(capacity), capacity, "Argument cannot be negative.");
			this._data = new Data();
			this._data.Items = new IRenderer[capacity];
		}

		/// <summary>
		/// Initializes a new instance of the RendererCollection class
		/// that contains elements copied from the specified <see cref='RendererList'/>.
		/// </summary>
		/// <param name="collection"></param>
		public RendererList(RendererList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException(nameof(collection));
			// The new list starts non-unique and exactly sized. Duplicates from the source are
			// copied, and its IsUnique setting is not carried over.
			this._data = new Data();
			this._data.Items = new IRenderer[collection.Count];
			AddRange(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Initializes a new instance of the RendererCollection class
		/// that contains elements copied from the specified <see langword='IRenderer[]'/>.
		/// </summary>
		/// <param name="array"></param>
		public RendererList(IRenderer[] array)
		{
			if (array == null)
				throw new BaseArgumentNullException(nameof(array));
			this._data = new Data();
			this._data.Items = new IRenderer[array.Length];
			AddRange(array, array.Length);
		}

		/// <summary>
		/// Gets the number of elements that the RendererCollection can contain.
		/// </summary>
		public virtual int Capacity
		{
			get => this._data.Items.Length;
	        set
	        {
		        // Capacity may not drop below Count, because SetCapacity copies Count elements
		        // into the new array.
		        if (value < this._data.Count)
			        throw new BaseArgumentOutOfRangeException(nameof(Capacity), value, "Value cannot be less than Count.");
		        this._data.SetCapacity(value);
	        }
        }

		/// <summary>
		/// Gets the number of elements actually contained in the RendererCollection.
		/// </summary>
		public int Count => this._data.Count;

		/// <summary>
		/// Gets a value indicating whether the collection has a fixed size.
		/// </summary>
		public virtual bool IsFixedSize => false;

		/// <summary>
		/// Gets a value indicating whether the collection is read-only.
		/// </summary>
		public virtual bool IsReadOnly => false;

		/// <summary>
		/// Gets a value indicating whether access to the collection is synchronized (thread-safe).
		/// </summary>
		/// <remarks>
		/// This property is not relevant to this class.
		/// </remarks>
		public bool IsSynchronized => false;

		/// <summary>
		/// Specifies whether collection contains unique elements.
		/// </summary>
		public virtual bool IsUnique
		{
			get => this._data.IsUnique;
			set
			{
				// Turning the flag on validates the existing contents first. If that check throws,
				// the flag stays off.
				if (value == this._data.IsUnique) return;
				if (value)
					CheckUnique();
				this._data.IsUnique = value;
			}
		}

		/// <summary>
		/// Gets or sets the element at the indexed location.
		/// </summary>
		public virtual IRenderer this[int index]
		{
			get
			{
				if (index < 0)
					throw new BaseArgumentOutOfRangeException(nameof(index), index, "RendererCollection.get[]: Argument cannot be negative.");
				if (index >= this._data.Count)
					throw new BaseArgumentOutOfRangeException(nameof(index), index, "RendererCollection.get[]: Argument must be less than Count.");
				return this._data.Items[index];
			}
			set
			{
				if (index < 0)
					throw new BaseArgumentOutOfRangeException(nameof(index), index, "RendererCollection.set[]: Argument cannot be negative.");
				if (index >= this._data.Count)
					throw new BaseArgumentOutOfRangeException(nameof(index), index, "RendererCollection.set[]: Argument must be less than Count.");
				// The check runs before the store, so a rejected value leaves the slot unchanged.
				if (this._data.IsUnique) CheckUnique(value, index);
				this._data.Items[index] = value;
			}
		}

		object System.Collections.IList.this[int index]
		{
			get => this[index];
			set => this[index] = (IRenderer)value;
		}

		/// <summary>
		/// Gets an object that can be used to synchronize access to the collection.
		/// </summary>
		/// <remarks>
		/// This property is not relevant to this class.
		/// </remarks>
		public object SyncRoot => this._data;

		/// <summary>
		/// Adds a IRenderer to the end of the RendererCollection.
		/// </summary>
		/// <param name="value">he IRenderer to be added to the end of the RendererCollection. </param>
		/// <returns>The index at which the IRenderer has been added.</returns>
		public virtual int Add(IRenderer value)
		{
			if (this._data.IsUnique) CheckUnique(value);
			var count = this._data.Count;
			if (count == this._data.Items.Length)
				this._data.EnsureCapacity(count + 1);
			this._data.Items[count] = value;
			// Post-increment returns the old Count, which is the index the value was stored at.
			return this._data.Count++;
		}

		int System.Collections.IList.Add(object value) => Add((IRenderer)value);

		/// <summary>
		/// Copies the elements of another RendererCollection to the end of the RendererCollection.
		/// </summary>
		public virtual void AddRange(RendererList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException(nameof(collection));
			AddRange(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Copies the elements of an IRenderer array to the end of the RendererCollection.
		/// </summary>
		public virtual void AddRange(IRenderer[] array)
		{
			if (array == null)
				throw new BaseArgumentNullException(nameof(array));
			AddRange(array, array.Length);
		}

		/// <summary>
		/// Searches a section of the RendererCollection for a given element using a binary search algorithm.
		/// </summary>
		public int BinarySearch(IRenderer value, System.Collections.IComparer comparer) => Array.BinarySearch(this._data.Items, 0, this._data.Count, value, comparer);

		/// <summary>
		/// Searches a section of the RendererCollection for a given element using a binary search algorithm.
		/// </summary>
		public int BinarySearch(int index, int count, IRenderer value, System.Collections.IComparer comparer)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException(nameof(index), index, "Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException(nameof(count), count, "Argument cannot be negative.");
			// The range must lie inside the used part of the array. Example: Count 5 allows index
			// 3 with count 2, but not index 3 with count 3.
			if (index + count > this._data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");
			return Array.BinarySearch(this._data.Items, index, count, value, comparer);
		}

		/// <summary>
		/// Removes all elements from the RendererCollection.
		/// </summary>
		public virtual void Clear()
		{
			if (this._data.Count == 0) return;
			// Only the used slots are cleared. Slots beyond Count are already null because the
			// remove paths null them.
			Array.Clear(this._data.Items, 0, this._data.Count);
			this._data.Count = 0;
		}

		/// <summary>
		/// Creates a shallow copy of the RendererCollection.
		/// </summary>
		public virtual object Clone()
		{
			// The copy is sized to Count, not to the source's capacity, and keeps the source's
			// IsUnique setting.
			var dataClone = new RendererList(this._data.Count);
			Array.Copy(this._data.Items, 0, dataClone._data.Items, 0, this._data.Count);
			dataClone._data.Count = this._data.Count;
			dataClone._data.IsUnique = this._data.IsUnique;
			return dataClone;
		}

		/// <summary>
		/// Determines whether a Object is in the RendererCollection.
		/// </summary>
		public bool Contains(IRenderer value) => IndexOf(value) >= 0;

		bool System.Collections.IList.Contains(object value) => Contains((IRenderer)value);

		/// <summary>
		/// Copies the entire RendererCollection to a compatible one-dimensional IRenderer array.
		/// </summary>
		public void CopyTo(IRenderer[] array) => ((System.Collections.ICollection)this).CopyTo(array, 0);

		/// <summary>
		/// Copies the entire RendererCollection to a compatible one-dimensional IRenderer array, starting at the specified index of the IRenderer.
		/// </summary>
		public void CopyTo(IRenderer[] array, int arrayIndex) => ((System.Collections.ICollection)this).CopyTo(array, arrayIndex);

		void System.Collections.ICollection.CopyTo(Array array, int arrayIndex)
		{
			this._data.CheckTargetArray(array, arrayIndex);
			Array.Copy(this._data.Items, 0, array, arrayIndex, this._data.Count);
		}

		/// <summary>
		/// Returns an enumerator that can iterate through the RendererCollection.
		/// </summary>
		public IRendererEnumerator GetEnumerator() => new ListEnumerator(this._data);

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => (System.Collections.IEnumerator)GetEnumerator();

		/// <summary>
		/// Searches the RendererCollection for a given element and returns the equally based index of the first occurrence (if any).
		/// </summary>
		public int IndexOf(IRenderer value)
		{
			var count = this._data.Count;
			var items = this._data.Items;
			if (value == null)
			{
				for (var index = 0; index < count; ++index)
				{
					if (items[index] == null)
						return index;
				}
				return -1;
			}
			for (var index = 0; index < count; ++index)
			{
				if (value == items[index])
					return index;
			}
			return -1;
		}

		int System.Collections.IList.IndexOf(object value) => IndexOf((IRenderer)value);

		/// <summary>
		/// Inserts an element into the RendererCollection at the specified index.
		/// </summary>
		public virtual void Insert(int index, IRenderer value)
		{
			var length = this._data.Count;
			if (index < 0)
				throw new BaseArgumentOutOfRangeException(nameof(index), index, "Argument cannot be negative.");
			if (index > length)
				throw new BaseArgumentOutOfRangeException(nameof(index), index, "Argument cannot exceed Count.");
			// The uniqueness check happens before any shifting, so a rejected insert leaves the
			// array untouched.
			if (this._data.IsUnique) CheckUnique(value);
			if (length == this._data.Items.Length)
				this._data.EnsureCapacity(length + 1);
			// Shifts the tail right by one. Example: Count 5 and index 2 moves slots 2..4 to 3..5.
			// Inserting at Count appends and skips the copy.
			if (index < length)
				Array.Copy(this._data.Items, index, this._data.Items, index + 1, length - index);
			this._data.Items[index] = value;
			++this._data.Count;
		}

		void System.Collections.IList.Insert(int index, object value) => Insert(index, (IRenderer)value);

		/// <summary>
		/// Returns a read-only wrapper for the specified RendererCollection.
		/// </summary>
		public static RendererList ReadOnly(RendererList collection) => collection == null ? throw new BaseArgumentNullException(nameof(collection)) : new ReadOnlyRendererList(collection._data);

		/// <summary>
		/// Removes the first occurrence of a specific IRenderer from the RendererCollection.
		/// </summary>
		public void Remove(IRenderer value)
		{
			var index = IndexOf(value);
			if (index >= 0)
				RemoveAt(index);
		}

		void System.Collections.IList.Remove(object value) => Remove((IRenderer)value);

		/// <summary>
		/// Removes the element at the specified index of the RendererCollection.
		/// </summary>
		public virtual void RemoveAt(int index)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException(nameof(index), index, "Argument cannot be negative.");
			if (index >= this._data.Count)
				throw new BaseArgumentOutOfRangeException(nameof(index), index, "Argument must be less than Count.");
			// Count is decremented first, so length is the index of the last old element. That
			// slot is then nulled so the list no longer holds a reference there.
			var length = --this._data.Count;
			var items = this._data.Items;
			if (index < length)
				Array.Copy(items, index + 1, items, index, length - index);
			items[length] = null;
		}

		/// <summary>
		/// Removes a range of elements from the RendererCollection.
		/// </summary>
		public virtual void RemoveRange(int index, int count)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException(nameof(index), index, "Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException(nameof(count), count, "Argument cannot be negative.");
			if (index + count > this._data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");
			if (count == 0) return;
			// Example: Count 10, index 2, count 3 gives Count 7. Slots 5..9 move to 2..6, then
			// slots 7..9 are cleared.
			this._data.Count -= count;
			if (index < this._data.Count)
				Array.Copy(this._data.Items, index + count, this._data.Items, index, this._data.Count - index);
			Array.Clear(this._data.Items, this._data.Count, count);
		}

		/// <summary>
		/// Reverses the order of the elements in the RendererCollection.
		/// </summary>
		public virtual void Reverse()
		{
			if (this._data.Count > 1)
				Array.Reverse(this._data.Items, 0, this._data.Count);
		}

		/// <summary>
		/// Reverses the order of the elements in the specified range.
		/// </summary>
		public virtual void Reverse(int index, int count)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException(nameof(index), index, "Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException(nameof(count), count, "Argument cannot be negative.");
			if (index + count > this._data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");
			// Ranges of zero or one element are left as they are.
			if (count > 1 && this._data.Count > 1)
				Array.Reverse(this._data.Items, index, count);
		}

		/// <summary>
		/// Sorts the elements in the RendererCollection.
		/// </summary>
		public virtual void Sort()
		{
			// Without a comparer, every element must implement IComparable, or Array.Sort throws.
			if (this._data.Count > 1)
				Array.Sort(this._data.Items, 0, this._data.Count);
		}

		/// <summary>
		/// Sorts the elements in the RendererCollection using the specified IComparer.
		/// </summary>
		public virtual void Sort(System.Collections.IComparer comparer)
		{
			if (this._data.Count > 1)
				Array.Sort(this._data.Items, 0, this._data.Count, comparer);
		}

		/// <summary>
		/// Sorts the elements in a range of the RendererCollection using the specified IComparer.
		/// </summary>
		public virtual void Sort(int index, int count, System.Collections.IComparer comparer)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException(nameof(index), index, "Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException(nameof(count), count, "Argument cannot be negative.");
			if (index + count > this._data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");
			if (count > 1 && this._data.Count > 1)
				Array.Sort(this._data.Items, index, count, comparer);
		}

		/// <summary>
		/// Copies the elements of the RendererCollection to a new IRenderer array.
		/// </summary>
		public IRenderer[] ToArray()
		{
			var objArray = new IRenderer[this._data.Count];
			Array.Copy(this._data.Items, objArray, this._data.Count);
			return objArray;
		}

		/// <summary>
		/// Sets the capacity to the actual number of elements.
		/// </summary>
		public virtual void TrimToSize() => this._data.SetCapacity(this._data.Count);

		/// <summary>
		/// Appends the first count slots of items after the current elements. Callers pass the live
		/// Count of another list, because its backing array may be longer than its contents. An
		/// empty range returns early, so it never triggers a uniqueness scan or a reallocation.
		/// </summary>
		void AddRange(IRenderer[] items, int count)
		{
			if (count == 0) return;
			// Each item is checked against elements already in this list and against the items
			// before it in the range. Nothing is added until every check passes, so a duplicate
			// leaves the list unchanged.
			if (this._data.IsUnique)
			{
				for (var i = 0; i < count; ++i)
				{
					CheckUnique(items[i]);
					if (Array.IndexOf(items, items[i], 0, i) >= 0)
						throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
				}
			}
			// The capacity is raised only when the new total does not fit. Example: with 16 slots,
			// 10 used and 8 added, EnsureCapacity(18) is called and the array grows to 32.
			if (this._data.Count + count > this._data.Items.Length)
				this._data.EnsureCapacity(this._data.Count + count);
			Array.Copy(items, 0, this._data.Items, this._data.Count, count);
			this._data.Count += count;
		}

		/// <summary>
		/// Walks from the end. IndexOf returns the first match, so a smaller index than i means
		/// arr[i] also occurs earlier. Example: [a, b, a] finds a at 0 when i is 2. This path
		/// throws InvalidOperationException, while the single-value checks throw
		/// NotSupportedException.
		/// </summary>
		void CheckUnique()
		{
			var arr = this._data.Items;
			for (var i = this._data.Count - 1; i > 0; --i)
			{
				if (IndexOf(arr[i]) < i)
					throw new InvalidOperationException("Collection cannot contain duplicate elements.");
			}
		}

		void CheckUnique(IRenderer value)
		{
			if (IndexOf(value) >= 0)
				throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
		}

		/// <summary>
		/// Ignores a match at index itself, so assigning a slot the value it already holds is
		/// allowed.
		/// </summary>
		void CheckUnique(IRenderer value, int index)
		{
			var existingIndex = IndexOf(value);
			if (existingIndex >= 0 && existingIndex != index)
				throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
		}

		#region Data

		[Serializable]
		[NotObfuscate]
		sealed class Data
		{
			[NotObfuscate]
			public const int DefaultCapacity = 16;

			[NotObfuscate]
			public IRenderer[] Items;

			[NotObfuscate]
			public int Count;

			[NotObfuscate]
			public bool IsUnique;

			public void CheckTargetArray(Array array, int arrayIndex)
			{
				if (array == null)
					throw new BaseArgumentNullException(nameof(array));
				if (array.Rank > 1)
					throw new ArgumentException("Argument cannot be multidimensional.", nameof(array));
				// An empty list copies nothing, so index 0 is accepted even for a zero-length
				// target. Any other index is validated as usual.
				if (arrayIndex == 0 && Count == 0) return;
				if (arrayIndex < 0)
					throw new BaseArgumentOutOfRangeException(nameof(arrayIndex), arrayIndex, "Argument cannot be negative.");
				if (arrayIndex >= array.Length)
					throw new ArgumentException("Argument must be less than array length.", nameof(arrayIndex));
				// The target needs room for Count elements starting at arrayIndex. Example: Count
				// 4 needs at least 4 slots from arrayIndex onward.
				if (Count > array.Length - arrayIndex)
					throw new ArgumentException("Argument section must be large enough for collection.", nameof(array));
			}

			/// <summary>
			/// New size is double the current length, or DefaultCapacity when the array is empty,
			/// raised to minimum if that is still too small. Examples: length 16 and minimum 17
			/// gives 32; length 16 and minimum 40 gives 40; length 0 gives 16.
			/// </summary>
			public void EnsureCapacity(int minimum)
			{
				var newCapacity = Items.Length == 0 ? DefaultCapacity : Items.Length * 2;
				if (newCapacity < minimum) newCapacity = minimum;
				SetCapacity(newCapacity);
			}

			/// <summary>
			/// Copies only the first Count slots, so callers must not pass a capacity below Count.
			/// </summary>
			public void SetCapacity(int capacity)
			{
				if (capacity == Items.Length) return;
				// Asking for zero gives a fresh array of DefaultCapacity, not an empty one.
				// TrimToSize on an empty list therefore leaves Capacity at 16. The old contents
				// are not copied on this path, which matters only because Count is zero whenever
				// it is reached through TrimToSize.
				if (capacity == 0)
					Items = new IRenderer[DefaultCapacity];
				else
				{
					var renderArray = new IRenderer[capacity];
					Array.Copy(Items, renderArray, Count);
					Items = renderArray;
				}
			}
		}

		/// <summary>
		/// Detects modification only through a change in Count. Replacing an element through the
		/// indexer, or sorting or reversing, does not invalidate it.
		/// </summary>
		[Serializable]
		sealed class ListEnumerator : IRendererEnumerator, System.Collections.IEnumerator
		{
			readonly Data _data;
			int _length;
			int _index;

			internal ListEnumerator(Data data)
			{
				this._data = data;
				// Snapshot of Count that MoveNext compares against. Reset takes a new snapshot so
				// the enumerator can be reused after a change.
				this._length = data.Count;
				this._index = -1;
			}

			/// <summary>
			/// Gets the element at the current
			/// position of the enumerator.
			/// </summary>
			public IRenderer Current
			{
				get
				{
					// The range is checked against the live Count, so Current throws before the
					// first MoveNext and after the last one.
					if (this._index < 0 || this._index >= this._data.Count)
						throw new InvalidOperationException("Enumerator is not on a collection element.");
					return this._data.Items[this._index];
				}
			}

			object System.Collections.IEnumerator.Current => Current;

			/// <summary>
			/// Advances the enumerator to the
			/// next element in the collection.
			/// </summary>
			public bool MoveNext()
			{
				// Any Add, Insert or Remove since the snapshot throws here, even if Count later
				// returns to the same value.
				if (this._length != this._data.Count)
					throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
				return ++this._index < this._length;
			}

			/// <summary>
			/// Sets the enumerator to its
			/// initial position.
			/// </summary>
			public void Reset()
			{
				this._length = this._data.Count;
				this._index = -1;
			}
		}

		/// <summary>
		/// Simple read-only list "wrapper" over internal <see cref='RendererList.Data'/>.
		/// </summary>
		/// <remarks>
		/// This class instance "stands" over the mutable <see cref='RendererList'/> instance
		/// to give read-only access to the items of the latter.
		/// </remarks>
		sealed class ReadOnlyRendererList : RendererList
		{
			public ReadOnlyRendererList(Data data)
				: base(data)
			{
			}

			/// <summary>
			/// Getter returns capacity of underlying array; setter throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override int Capacity
			{
				get => base.Capacity;
                set => throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Returns True.
			/// </summary>
			public override bool IsFixedSize => true;

			/// <summary>
			/// Returns True.
			/// </summary>
			public override bool IsReadOnly => true;

			/// <summary>
			/// Getter returns underlying value; setter throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override bool IsUnique
			{
				get => base.IsUnique;
                set => throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Gets value at the specified <paramref name="index"/>; setter throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override IRenderer this[int index]
			{
				get => base[index];
                set => throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override int Add(IRenderer value)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void AddRange(RendererList collection)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void AddRange(IRenderer[] array)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void Clear()
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Returns read-only clone of this instance.
			/// </summary>
			public override object Clone() => new ReadOnlyRendererList(((RendererList)base.Clone())._data);

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void Insert(int index, IRenderer value)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void RemoveAt(int index)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void RemoveRange(int index, int count)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void Reverse()
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void Reverse(int index, int count)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void Sort()
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void Sort(System.Collections.IComparer comparer)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void Sort(int index, int count, System.Collections.IComparer comparer)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Throws <see cref='NotSupportedException'/>.
			/// </summary>
			public override void TrimToSize()
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}
        }

        #endregion
    }
}
