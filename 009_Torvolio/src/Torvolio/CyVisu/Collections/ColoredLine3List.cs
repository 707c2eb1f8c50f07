using System;
using System.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using NineRays.Obfuscator;

namespace Torvolio.CyVisu.Collections
{
	/// <summary>
	/// Implemets a collection of Torvolio.CyVisu.Public.ColoredLine3 class.
	/// </summary>
	[Serializable]
	public class ColoredLine3List : IColoredLine3List, IList, ICloneable
	{
		#region Construction

		/// <summary>
		/// Initializes a new instance of the <see cref="ColoredLine3List"/>
		/// class that is empty and has the default initial capacity.
		/// </summary>
		public ColoredLine3List()
		{
			this._data = new Data();
			// Every constructor allocates a fresh Data with its own array. Only the private Data
			// constructor shares storage.
			this._data.Items = new ColoredLine3[Data.DefaultCapacity];
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ColoredLine3List"/>
		/// class that is empty and has the specified initial capacity.
		/// </summary>
		/// <param name="capacity">The number of elements that the
		/// new list can initially store.</param>
		public ColoredLine3List(int capacity)
		{
			if (capacity < 0)
			{
				throw new BaseArgumentOutOfRangeException("capacity", capacity,
					"Argument cannot be negative.");
			}

			this._data = new Data();
			// A capacity of 0 creates an empty array. The first Add then grows it to
			// DefaultCapacity.
			this._data.Items = new ColoredLine3[capacity];
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ColoredLine3List"/>
		/// class that contains elements copied from the specified collection
		/// and has sufficient capacity to accommodate the number of
		/// elements copied.
		/// </summary>
		/// <param name="collection">The collection whose elements are copied
		/// to the new list.</param>
		public ColoredLine3List(ColoredLine3List collection)
		{
			if (collection == null)
			{
				throw new BaseArgumentNullException("collection");
			}

			this._data = new Data();
			this._data.Items = new ColoredLine3[collection.Count];
			// The source's backing array may be longer than its Count, so only Count elements are
			// taken. The new array is sized exactly to that number.
			this.AddRange(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ColoredLine3List"/>
		/// class that contains elements copied from the specified array
		/// and has sufficient capacity to accommodate the number of
		/// elements copied.
		/// </summary>
		/// <param name="array">The array whose elements are copied
		/// to the new list.</param>
		public ColoredLine3List(ColoredLine3[] array)
		{
			if (array == null)
			{
				throw new BaseArgumentNullException("array");
			}

			this._data = new Data();
			this._data.Items = new ColoredLine3[array.Length];
			this.AddRange(array, array.Length);
		}

		#endregion

		#region Public Types

		/// <summary>
		/// Implements a thread-agnostic state-save-restore storage 
		/// for a ColoredLine3List class
		/// </summary>
		[Serializable]
		[NotObfuscate]
		private sealed class Data
		{
			/// <summary>
			/// DefaultCapacity is both the starting size and the size used whenever a zero capacity
			/// is requested.
			/// </summary>
			[NotObfuscate]
			public const int DefaultCapacity = 16;

			/// <summary>Collection items array</summary>
			[NotObfuscate]
			public ColoredLine3[] Items;
			/// <summary>Number of items in the collection</summary>
			[NotObfuscate]
			public int Count;
			/// <summary>Unique elements flag</summary>
			[NotObfuscate]
			public bool IsUnique;

			public void CheckTargetArray(Array array, int arrayIndex)
			{
				if (array == null)
				{
					throw new BaseArgumentNullException("array");
				}
				if (array.Rank > 1)
				{
					throw new ArgumentException(
						"Argument cannot be multidimensional.", "array");
				}

				// An empty copy into index 0 is accepted before the range checks, so an empty list
				// can be copied into a zero-length array.
				if (arrayIndex == 0 && this.Count == 0)
				{
					return;
				}
				if (arrayIndex < 0)
				{
					throw new BaseArgumentOutOfRangeException("arrayIndex",
						arrayIndex, "Argument cannot be negative.");
				}
				if (arrayIndex >= array.Length)
				{
					throw new ArgumentException(
						"Argument must be less than array length.", "arrayIndex");
				}
				// Example: with Count 5, a 10-element array and arrayIndex 6, only 4 slots remain,
				// so this throws.
				if (this.Count > array.Length - arrayIndex)
				{
					throw new ArgumentException("Argument section must "
						+ "be large enough for collection.", "array");
				}
			}

			public void EnsureCapacity(int minimum)
			{
				// Growth doubles the array to keep appends amortized, starting from
				// DefaultCapacity when the array is empty. For example, 16 slots grow to 32. A
				// larger bulk request such as minimum = 50 on 16 slots jumps straight to 50.
				int newCapacity = (this.Items.Length == 0 ? DefaultCapacity
					: this.Items.Length * 2);
				if (newCapacity < minimum)
				{
					newCapacity = minimum;
				}
				this.SetCapacity(newCapacity);
			}

			public void SetCapacity(int capacity)
			{
				if (capacity == this.Items.Length)
				{
					return;
				}

				// A request for zero capacity allocates DefaultCapacity (16) slots instead of an
				// empty array. This is why TrimToSize on an empty list leaves Capacity at 16, not
				// 0.
				if (capacity == 0)
				{
					this.Items = new ColoredLine3[DefaultCapacity];
					return;
				}

				ColoredLine3[] temp = new ColoredLine3[capacity];
				// Copies only the first Count slots. Callers keep capacity >= Count, which the
				// Capacity setter enforces, so no live element is lost.
				Array.Copy(this.Items, temp, this.Count);
				this.Items = temp;
			}
		}

		/// <summary>
		/// Implements thread-agnostic state-save-restore enumerator for a
		/// ColoredLine3List class
		/// </summary>
		[Serializable]
		private sealed class ColoredLine3ListEnumerator : IColoredLine3Enumerator, IEnumerator
		{
			readonly Data _data;
			int _version;
			int _index;
			/// <summary>
			/// The "version" snapshot is the element count at creation. MoveNext throws only when
			/// Count differs from it, so an indexer assignment, Sort or Reverse that keeps Count
			/// unchanged passes through unnoticed.
			/// </summary>
			internal ColoredLine3ListEnumerator(Data data)
			{
				this._data = data;
				this._version = data.Count;
				this._index = -1;
			}

			public ColoredLine3 Current
			{
				get
				{
					if (this._index < 0 || this._index >= this._data.Count)
					{
						throw new InvalidOperationException(
							"Enumerator is not on a collection element.");
					}

					return this._data.Items[this._index];
				}
			}

			object IEnumerator.Current
			{
				get
				{
					return Current;
				}
			}

			public bool MoveNext()
			{
				if (this._version != this._data.Count)
				{
					throw new InvalidOperationException(
						"Enumerator invalidated by modification to collection.");
				}

				// Bounded by the count snapshot rather than the live Count. Any mismatch between
				// the two has already thrown above.
				return (++this._index < this._version);
			}

			public void Reset()
			{
				// Reset takes a new count snapshot, so an enumerator invalidated by an add or
				// remove becomes usable again after Reset.
				this._version = this._data.Count;
				this._index = -1;
			}
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets the total number of elements the internal data
		/// structure can hold without resizing.
		/// </summary>
		public virtual int Capacity
		{
			get
			{
				return this._data.Items.Length;
			}
			set
			{
				// Capacity can never drop below Count. Setting it to 0 on an empty list still
				// yields 16 slots, as SetCapacity shows.
				if (value < this._data.Count)
				{
					throw new BaseArgumentOutOfRangeException("Capacity", value,
						"Value cannot be less than Count.");
				}

				this._data.SetCapacity(value);
			}
		}

		/// <summary>
		/// Gets the number of elements actually contained in the <see cref="ColoredLine3List"/>.
		/// </summary>
		public int Count
		{
			get
			{
				return this._data.Count;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the <see cref="ColoredLine3List"/> has a fixed size.
		/// </summary>
		public virtual bool IsFixedSize
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the <see cref="ColoredLine3List"/> is read-only.
		/// </summary>
		public virtual bool IsReadOnly
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets a value indicating whether access to the <see cref="ColoredLine3List"/> is synchronized (thread-safe).
		/// </summary>
		public bool IsSynchronized
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Determines how this collection treats duplicate elements.
		/// </summary>
		/// <remarks>
		/// When this property is set to true, an attempt to add an element
		/// already contained in the collection will throw an exception.
		/// When false, duplicate elements are allowed.
		/// </remarks>
		public virtual bool IsUnique
		{
			get
			{
				return this._data.IsUnique;
			}
			set
			{
				if (value == this._data.IsUnique)
				{
					return;
				}
				if (value)
				{
					// Existing contents are validated before the flag is set, so a failed switch
					// leaves IsUnique false and the list unchanged.
					this.EnsureUnique();
				}
				this._data.IsUnique = value;
			}
		}

		/// <summary>
		/// Gets or sets the element at the specified index in the list.
		/// </summary>
		/// <param name="index">The zero-based index
		/// of the element to get or set.</param>
		public virtual ColoredLine3 this[int index]
		{
			get
			{
				if (index < 0)
				{
					throw new BaseArgumentOutOfRangeException("index", index,
						"ColoredLine3Collection.get[]: Argument cannot be negative.");
				}
				if (index >= this._data.Count)
				{
					throw new BaseArgumentOutOfRangeException("index", index,
						"ColoredLine3Collection.get[]: "
						+ "Argument must be less than Count.");
				}

				return this._data.Items[index];
			}
			set
			{
				if (index < 0)
				{
					throw new BaseArgumentOutOfRangeException("index", index,
						"ColoredLine3Collection.set[]: Argument cannot be negative.");
				}
				if (index >= this._data.Count)
				{
					throw new BaseArgumentOutOfRangeException("index", index,
						"ColoredLine3Collection.set[]: "
						+ "Argument must be less than Count.");
				}
				if (this._data.IsUnique)
				{
					// Passing the target index lets an element be reassigned to its own slot
					// without counting itself as a duplicate.
					this.EnsureUnique(value, index);
				}

				this._data.Items[index] = value;
			}
		}

		/// <summary>
		/// Gets an object that can be used to synchronize access
		/// to the <see cref="ColoredLine3List"/>.
		/// </summary>
		public object SyncRoot
		{
			get
			{
				// The lock object is the shared Data, so a read-only wrapper and its source list
				// hand out the same SyncRoot.
				return this._data;
			}
		}

		#endregion

		#region Explicit Interface Member Implementation

		object IList.this[int index]
		{
			get
			{
				return this[index];
			}
			set
			{
				// The cast throws InvalidCastException for a non-ColoredLine3 value. A null value
				// passes through.
				this[index] = (ColoredLine3)value;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Adds an Torvolio.CyVisu.Public.ColoredLine3 object to the end of the <see cref="ColoredLine3List"/>.
		/// </summary>
		/// <param name="value">The Torvolio.CyVisu.Public.ColoredLine3 object to be added to the end of the
		/// <see cref="ColoredLine3List"/>. The value can be null.</param>	
		public virtual int Add(ColoredLine3 value)
		{
			if (this._data.IsUnique)
			{
				this.EnsureUnique(value);
			}
			int count = this._data.Count;
			if (count == this._data.Items.Length)
			{
				// Grows only when the array is full. Add returns the element's index, which is the
				// Count before the increment.
				this._data.EnsureCapacity(count + 1);
			}
			this._data.Items[count] = value;
			return this._data.Count++;
		}

		int IList.Add(object value)
		{
			return Add((ColoredLine3)value);
		}

		/// <summary>
		/// Adds the elements of another <see cref="ColoredLine3List"/>
		/// to the end of the current list.
		/// </summary>
		/// <param name="collection">The <see cref="ColoredLine3List"/>
		/// whose elements are to be added to the end of the current list.
		/// The collection itself cannot be null, but it can contain elements
		/// that are null.</param>
		public virtual void AddRange(ColoredLine3List collection)
		{
			if (collection == null)
			{
				throw new BaseArgumentNullException("collection");
			}

			this.AddRange(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Adds the elements of an array to the end
		/// of the current list.
		/// </summary>
		/// <param name="array">The array
		/// whose elements are to be added to the end of the current list.
		/// The collection itself cannot be null, but it can contain elements
		/// that are null.</param>
		public virtual void AddRange(ColoredLine3[] array)
		{
			if (array == null)
			{
				throw new BaseArgumentNullException("array");
			}

			this.AddRange(array, array.Length);
		}

		private void AddRange(ColoredLine3[] values, int count)
		{
			if (count == 0)
			{
				return;
			}
			// All values are checked before anything is copied, so a duplicate found here leaves
			// the list unchanged.
			if (this._data.IsUnique)
			{
				for (int index = 0; index < count; index++)
				{
					this.EnsureUnique(values[index]);
					// A value met earlier in the same range is a duplicate as well.
					if (Array.IndexOf(values, values[index], 0, index) >= 0)
					{
						throw new NotSupportedException(
							"Unique collections cannot contain duplicate elements.");
					}
				}
			}
			// The capacity check and the copy use only the first count slots of values. Callers
			// pass either an array's full length or another list's Count, which excludes that
			// list's unused tail slots.
			if (this._data.Count + count > this._data.Items.Length)
			{
				this._data.EnsureCapacity(this._data.Count + count);
			}
			Array.Copy(values, 0, this._data.Items, this._data.Count, count);
			this._data.Count += count;
		}

		/// <summary>
		/// Searches a range of elements in the sorted <def>ColoredLine3List</def>
		/// for an element using the specified comparer and returns the zero-based
		/// index of the element.
		/// </summary>
		/// <param name="value">The Torvolio.CyVisu.Public.ColoredLine3 object to locate.
		/// The value can be null.</param>
		/// <param name="comparer">The <see cref="IComparer"/>
		/// implementation to use when comparing elements, or null to use
		/// the default comparer that is the <see cref="IComparable"/>
		/// implementation of each element.</param>
		public int BinarySearch(ColoredLine3 value,
			IComparer comparer)
		{
			// The search covers only the live range 0..Count. The result follows
			// Array.BinarySearch, so a miss returns the bitwise complement of the insertion point.
			// The list must already be sorted by the same comparer.
			return Array.BinarySearch(this._data.Items, 0, this._data.Count,
				value, comparer);
		}

		/// <summary>
		/// Searches a range of elements in the sorted <def>ColoredLine3List</def>
		/// for an element using the specified comparer and returns the zero-based
		/// index of the element.
		/// </summary>
		/// <param name="index">The zero-based starting index of the range to search.</param>
		/// <param name="count">The length of the range to search.</param>
		/// <param name="value">The Torvolio.CyVisu.Public.ColoredLine3 object to locate.
		/// The value can be null.</param>
		/// <param name="comparer">The <see cref="IComparer"/>
		/// implementation to use when comparing elements, or null to use
		/// the default comparer that is the <see cref="IComparable"/>
		/// implementation of each element.</param>
		public int BinarySearch(int index, int count, ColoredLine3 value,
			IComparer comparer)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			}

			if (count < 0)
			{
				throw new BaseArgumentOutOfRangeException("count", count,
					"Argument cannot be negative.");
			}

			// Ensures the range lies within the live elements, not merely within the array's
			// capacity.
			if (index + count > this._data.Count)
			{
				throw new ArgumentException(
					"Arguments denote invalid range of elements.");
			}

			return Array.BinarySearch(this._data.Items, index, count,
				value, comparer);
		}

		/// <summary>
		/// Removes all elements from the <see cref="ColoredLine3List"/>.
		/// </summary>
		public virtual void Clear()
		{
			if (this._data.Count == 0)
			{
				return;
			}
			// Nulls out the used slots so the elements are no longer referenced. The capacity is
			// kept.
			Array.Clear(this._data.Items, 0, this._data.Count);
			this._data.Count = 0;
		}

		/// <summary>
		/// Creates a shallow copy of the <see cref="ColoredLine3List"/>.
		/// </summary>
		public virtual object Clone()
		{
			ColoredLine3List lst = new ColoredLine3List(this._data.Count);
			Array.Copy(this._data.Items, 0, lst._data.Items, 0, this._data.Count);
			lst._data.Count = this._data.Count;
			// Clone is shallow: the same element references are shared, and the unique flag is
			// carried over.
			lst._data.IsUnique = this._data.IsUnique;
			return lst;
		}

		/// <summary>
		/// Determines whether an element is in the <see cref="ColoredLine3List"/>.
		/// </summary>
		/// <param name="value">The Torvolio.CyVisu.Public.ColoredLine3 object to locate in the
		/// <see cref="ColoredLine3List"/>. The value can be null.</param>
		public bool Contains(ColoredLine3 value)
		{
			return (IndexOf(value) >= 0);
		}

		bool IList.Contains(object value)
		{
			return Contains((ColoredLine3)value);
		}

		/// <summary>
		/// Creates a new <see cref="ColoredLine3List"/> as a copy
		/// of the current list, cloning each element.
		/// </summary>
		public ColoredLine3List Copy()
		{
			// Deep copy: each non-null element is cloned and null slots stay null. The new list
			// does not inherit IsUnique.
			int count = this._data.Count;
			ColoredLine3List collection = new ColoredLine3List(count);
			ColoredLine3[] sourceArray = this._data.Items;
			ColoredLine3[] targetArray = collection._data.Items;
			for (int index = 0; index < count; index++)
			{
				if (sourceArray[index] != null)
				{
					targetArray[index] = (ColoredLine3)sourceArray[index].Clone();
				}
			}
			collection._data.Count = count;
			return collection;
		}

		/// <summary>
		/// Copies the entire <see cref="ColoredLine3List"/> to a one-dimensional
		/// array of Torvolio.CyVisu.Public.ColoredLine3 objects.
		/// </summary>
		/// <param name="array">The one-dimensional array of Torvolio.CyVisu.Public.ColoredLine3 objects that is
		/// the destination of the elements copied from <see cref="ColoredLine3List"/>.
		/// The array must have zero-based indexing.</param>
		public void CopyTo(ColoredLine3[] array)
		{
			((ICollection)this).CopyTo(array, 0);
		}

		/// <summary>
		/// Copies the elements of the <see cref="ColoredLine3List"/>
		/// to a one-dimensional Array, starting at the specified index
		/// of the target array.
		/// </summary>
		public void CopyTo(ColoredLine3[] array, int arrayIndex)
		{
			((ICollection)this).CopyTo(array, arrayIndex);
		}

		void ICollection.CopyTo(Array array, int arrayIndex)
		{
			this._data.CheckTargetArray(array, arrayIndex);

			Array.Copy(this._data.Items, 0, array, arrayIndex, this._data.Count);
		}

		/// <summary>
		/// Returns a thread-agnostic state-save-restore enumerator
		/// that represents the collection.
		/// </summary>
		public IColoredLine3Enumerator GetEnumerator()
		{
			return new ColoredLine3ListEnumerator(this._data);
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return (IEnumerator)GetEnumerator();
		}

		/// <summary>
		/// Returns the zero-based index of the first occurrence of the specified
		/// Torvolio.CyVisu.Public.ColoredLine3 object in the <see cref="ColoredLine3List"/>,
		/// or -1 if it is not found.
		/// </summary>
		/// <param name="value">The Torvolio.CyVisu.Public.ColoredLine3 object to locate.
		/// The value can be null.</param>
		public int IndexOf(ColoredLine3 value)
		{
			int count = this._data.Count;
			ColoredLine3[] items = this._data.Items;
			// A null value is searched for separately, and it matches the first null slot.
			if (value == null)
			{
				for (int index = 0; index < count; index++)
				{
					if (items[index] == null)
					{
						return index;
					}
				}
				return -1;
			}
			for (int index = 0; index < count; index++)
			{
				// Matching is by reference identity, not by Equals. Two distinct ColoredLine3
				// objects with equal contents count as different, which also governs Contains,
				// Remove and the IsUnique checks.
				if (object.ReferenceEquals(value, items[index]))
				{
					return index;
				}
			}
			return -1;
		}

		int IList.IndexOf(object value)
		{
			return IndexOf((ColoredLine3)value);
		}

		/// <summary>
		/// Inserts an element into the <see cref="ColoredLine3List"/>
		/// at the specified index.
		/// </summary>
		/// <param name="index">The zero-based
		/// index at which the Torvolio.CyVisu.Public.ColoredLine3 object should be inserted.</param>
		/// <param name="value">The Torvolio.CyVisu.Public.ColoredLine3 object to insert.
		/// The value can be null.</param>
		public virtual void Insert(int index, ColoredLine3 value)
		{
			int count = this._data.Count;
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			}
			if (index > count)
			{
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot exceed Count.");
			}
			if (this._data.IsUnique)
			{
				this.EnsureUnique(value);
			}
			// Capacity is made room for before the shift below, because the shift writes one slot
			// past the old Count.
			if (count == this._data.Items.Length)
			{
				this._data.EnsureCapacity(count + 1);
			}
			if (index < count)
			{
				// Shifts the tail one slot right so the new element can take index. Inserting at
				// index == Count is an append and skips the shift.
				Array.Copy(this._data.Items, index, this._data.Items,
					index + 1, count - index);
			}
			this._data.Items[index] = value;
			this._data.Count++;
		}

		void IList.Insert(int index, object value)
		{
			Insert(index, (ColoredLine3)value);
		}

		/// <summary>
		/// Returns a read-only <see cref="ColoredLine3List"/> wrapper
		/// for the specified list.
		/// </summary>
		/// <param name="collection">The list to wrap.</param>
		public static ColoredLine3List ReadOnly(ColoredLine3List collection)
		{
			if (collection == null)
			{
				throw new BaseArgumentNullException("collection");
			}
			// The wrapper reuses this list's Data, so it is a live view: adds, removes and sorts
			// made through the original list show through it, while the wrapper's own mutators
			// throw.
			return new ReadOnlyColoredLine3List(collection._data);
		}

		/// <summary>
		/// Removes the first occurrence of a specific Torvolio.CyVisu.Public.ColoredLine3
		/// object from the <see cref="ColoredLine3List"/>.
		/// </summary>
		/// <param name="value">The Torvolio.CyVisu.Public.ColoredLine3 object to remove from the
		/// <see cref="ColoredLine3List"/>. The value can be null.</param>
		public void Remove(ColoredLine3 value)
		{
			int index = this.IndexOf(value);
			if (index >= 0)
			{
				this.RemoveAt(index);
			}
		}

		void IList.Remove(object value)
		{
			Remove((ColoredLine3)value);
		}

		/// <summary>
		/// Removes the element at the specified index of the
		/// <see cref="ColoredLine3List"/>.
		/// </summary>
		/// <param name="index">The zero-based
		/// index of the element to remove.</param>
		public virtual void RemoveAt(int index)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			}
			if (index >= this._data.Count)
			{
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument must be less than Count.");
			}

			// Count is decremented first, so newCount is the index of the last live slot. The tail
			// is then shifted left over the removed element.
			int newCount = --this._data.Count;
			ColoredLine3[] values = this._data.Items;
			if (index < newCount)
			{
				Array.Copy(values, index + 1, values, index, newCount - index);
			}
			// Clears the vacated last slot so the array keeps no reference to an element that is
			// no longer in the list.
			values[newCount] = null;
		}

		/// <summary>
		/// Removes a range of elements from the <see cref="ColoredLine3List"/>.
		/// </summary>
		/// <param name="index">The zero-based starting index of the range
		/// of elements to remove.</param>
		/// <param name="count">The number of elements to remove.</param>
		public virtual void RemoveRange(int index, int count)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			}

			if (count < 0)
			{
				throw new BaseArgumentOutOfRangeException("count", count,
					"Argument cannot be negative.");
			}

			if (index + count > this._data.Count)
			{
				throw new ArgumentException(
					"Arguments denote invalid range of elements.");
			}

			if (count == 0)
			{
				return;
			}

			// Example: with Count 10, index 2 and count 3, Count becomes 7. The elements at 5..9
			// move to 2..6, and slots 7..9 are cleared.
			this._data.Count -= count;
			if (index < this._data.Count)
			{
				Array.Copy(this._data.Items, index + count, this._data.Items,
					index, this._data.Count - index);
			}
			Array.Clear(this._data.Items, this._data.Count, count);
		}

		/// <summary>
		/// Reverses the order of the elements in the whole
		/// <see cref="ColoredLine3List"/>.
		/// </summary>
		public virtual void Reverse()
		{
			if (this._data.Count > 1)
			{
				Array.Reverse(this._data.Items, 0, this._data.Count);
			}
		}

		/// <summary>
		/// Reverses the order of the elements in the specified range.
		/// </summary>
		/// <param name="index">The zero-based starting index of the range
		/// to reverse.</param>
		/// <param name="count">The number of elements in the range to reverse.</param>
		public virtual void Reverse(int index, int count)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			}

			if (count < 0)
			{
				throw new BaseArgumentOutOfRangeException("count", count,
					"Argument cannot be negative.");
			}

			if (index + count > this._data.Count)
			{
				throw new ArgumentException(
					"Arguments denote invalid range of elements.");
			}

			// Ranges of length 0 or 1 are left untouched after validation.
			if (count > 1 && this._data.Count > 1)
			{
				Array.Reverse(this._data.Items, index, count);
			}
		}

		/// <summary>
		/// Sorts the elements in the entire <see cref="ColoredLine3List"/>.
		/// </summary>
		public virtual void Sort()
		{
			if (this._data.Count > 1)
			{
				// With no comparer, sorting relies on the IComparable of each element.
				Array.Sort((ColoredLine3[])this._data.Items, 0, this._data.Count);
			}
		}

		/// <summary>
		/// Sorts the elements in the entire <see cref="ColoredLine3List"/>
		/// using the specified comparer.
		/// </summary>
		/// <param name="comparer">The <see cref="IComparer"/>
		/// implementation to use when comparing elements, or null to use
		/// the default comparer that is the <see cref="IComparable"/>
		/// implementation of each element.</param>
		public virtual void Sort(IComparer comparer)
		{
			if (this._data.Count > 1)
			{
				Array.Sort(this._data.Items, 0, this._data.Count, comparer);
			}
		}

		/// <summary>
		/// Sorts the elements in a range of elements in
		/// <see cref="ColoredLine3List"/> using the specified comparer.
		/// </summary>
		/// <param name="index">The zero-based starting index of the range
		/// to sort.</param>
		/// <param name="count">The length of the range to sort.</param>
		/// <param name="comparer">The <see cref="IComparer"/>
		/// implementation to use when comparing elements, or null to use
		/// the default comparer that is the <see cref="IComparable"/>
		/// implementation of each element.</param>
		public virtual void Sort(int index, int count, IComparer comparer)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			}

			if (count < 0)
			{
				throw new BaseArgumentOutOfRangeException("count", count,
					"Argument cannot be negative.");
			}

			if (index + count > this._data.Count)
			{
				throw new ArgumentException(
					"Arguments denote invalid range of elements.");
			}

			if (count > 1 && this._data.Count > 1)
			{
				Array.Sort(this._data.Items, index, count, comparer);
			}
		}

		/// <summary>
		/// Copies the elements of the <see cref="ColoredLine3List"/>
		/// to a new array.
		/// </summary>
		/// <returns>An array containing copies of the elements of the
		/// <see cref="ColoredLine3List"/>.</returns>
		public ColoredLine3[] ToArray()
		{
			ColoredLine3[] array = new ColoredLine3[this._data.Count];
			System.Array.Copy(this._data.Items, array, this._data.Count);
			return array;
		}

		/// <summary>
		/// Sets the capacity to the actual number of elements in the
		/// <see cref="ColoredLine3List"/>.
		/// </summary>
		public virtual void TrimToSize()
		{
			this._data.SetCapacity(this._data.Count);
		}

		#endregion

		#region Helpers

		private void EnsureUnique()
		{
			ColoredLine3[] items = this._data.Items;
			// Walks backwards and asks IndexOf for each element. A first match at a lower index
			// means an earlier slot holds the same reference. Index 0 cannot have an earlier twin,
			// so the loop stops at 1. The cost is quadratic in Count.
			for (int index = this._data.Count - 1; index > 0; index--)
			{
				if (this.IndexOf(items[index]) < index)
				{
					throw new InvalidOperationException(
						"Collection cannot contain duplicate elements.");
				}
			}
		}

		private void EnsureUnique(ColoredLine3 value)
		{
			if (this.IndexOf(value) >= 0)
			{
				throw new NotSupportedException(
					"Unique collections cannot contain duplicate elements.");
			}
		}

		/// <summary>
		/// Throws only if the value is found at a position other than the given index.
		/// </summary>
		private void EnsureUnique(ColoredLine3 value, int index)
		{
			int temp = this.IndexOf(value);
			if (temp >= 0 && temp != index)
			{
				throw new NotSupportedException(
					"Unique collections cannot contain duplicate elements.");
			}
		}

		#endregion

		#region Private fields

		/// <summary>
		/// Internal storage of the collection
		/// </summary>
		[NotObfuscate]
		private readonly Data _data;

		#endregion

		#region Construction helpers

		/// <summary>
		/// Shares the given Data instead of copying it, so a wrapper built here sees every later
		/// change made through the list that owns the same Data.
		/// </summary>
		private ColoredLine3List(Data data)
		{
			this._data = data;
		}

		#endregion

		#region ReadOnly collection

		/// <summary>
		/// Read-only view over a shared Data. Every mutator throws NotSupportedException; the
		/// getters, searches, copies and enumeration fall through to the base class and read the
		/// live storage.
		/// </summary>
		private sealed class
			ReadOnlyColoredLine3List : ColoredLine3List
		{
			public ReadOnlyColoredLine3List(Data data) : base(data)
			{
			}

			public override int Capacity
			{
				get
				{
					return base.Capacity;
				}
				set
				{
					throw new NotSupportedException(
						"Read-only collections cannot be modified.");
				}
			}

			public override bool IsFixedSize
			{
				get
				{
					return true;
				}
			}

			public override bool IsReadOnly
			{
				get
				{
					return true;
				}
			}

			public override bool IsUnique
			{
				get
				{
					return base.IsUnique;
				}
				set
				{
					throw new NotSupportedException(
						"Read-only collections cannot be modified.");
				}
			}

			public override ColoredLine3 this[int index]
			{
				get
				{
					return base[index];
				}
				set
				{
					throw new NotSupportedException(
						"Read-only collections cannot be modified.");
				}
			}

			public override int Add(ColoredLine3 value)
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void AddRange(ColoredLine3List collection)
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void AddRange(ColoredLine3[] array)
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Clear()
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override object Clone()
			{
				// Clones the shared contents into a new, independent Data and wraps that, so the
				// clone stays read-only but no longer follows the original list.
				return new ReadOnlyColoredLine3List((
					(ColoredLine3List)base.Clone())._data);
			}

			public override void Insert(int index, ColoredLine3 value)
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void RemoveAt(int index)
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void RemoveRange(int index, int count)
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Reverse()
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Reverse(int index, int count)
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Sort()
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Sort(IComparer comparer)
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Sort(int index, int count, IComparer comparer)
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void TrimToSize()
			{
				throw new NotSupportedException(
					"Read-only collections cannot be modified.");
			}
		}

		#endregion
	}
}
