using System;
using NineRays.Obfuscator;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements.Terrain;

namespace Torvolio.CaltaRa.Collections
{
	#region class BaseTerrainShaperList
	/// <summary>
	/// Сollection of BaseTerrainShaper objects
	/// </summary>
	[Serializable]
	public class BaseTerrainShaperList: IBaseTerrainShaperList, System.Collections.IList, System.Collections.ICollection, System.Collections.IEnumerable, ICloneable
	{
		#region construction
		/// <summary>
		/// Shares the given storage rather than copying it, so a wrapper built this way sees every
		/// later change made through the list that owns the same Data.
		/// </summary>
		private BaseTerrainShaperList(Data data)
		{
			// The storage object is also returned as SyncRoot, so a lock taken on it covers every
			// list that shares this Data.
			_data = data;
		}

		/// <summary>
		/// Construct an empty collection
		/// </summary>
		public BaseTerrainShaperList()
		{
			_data = new Data();
			// Starts with DefaultCapacity slots, so the first 16 Add calls do not reallocate.
			_data.Items = new BaseTerrainShaper[Data.DefaultCapacity];
		}

		/// <summary>
		/// Construct an empty collection with the given capacity
		/// </summary>
		/// <param name="capacity">Initial capacity</param>
		/// <exception cref="BaseArgumentOutOfRangeException">capacity is negative</exception>
		public BaseTerrainShaperList(int capacity)
		{
			if (capacity < 0)
				throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
			_data = new Data();
			// A capacity of 0 gives an empty array; the first Add then grows it to DefaultCapacity
			// through EnsureCapacity.
			_data.Items = new BaseTerrainShaper[capacity];
		}

		/// <summary>
		/// Construct a copy of the given collection
		/// </summary>
		/// <param name="collection">BaseTerrainShaperList</param>
		/// <exception cref="BaseArgumentNullException">collection is null</exception>
		public BaseTerrainShaperList(BaseTerrainShaperList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException("collection");
			_data = new Data();
			// Sized to the source Count rather than its Capacity, so the copy holds no spare
			// slots.
			_data.Items = new BaseTerrainShaper[collection.Count];
			// Only the first Count slots of the source storage are used; the spare slots past
			// Count are ignored.
			AddHelper(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Construct a copy of the given array of elements
		/// </summary>
		/// <param name="array">Array of BaseTerrainShaper</param>
		/// <exception cref="BaseArgumentNullException">array is null</exception>
		public BaseTerrainShaperList(BaseTerrainShaper[] array)
		{
			if (array == null)
				throw new BaseArgumentNullException("array");
			_data = new Data();
			_data.Items = new BaseTerrainShaper[array.Length];
			AddHelper(array, array.Length);
		}
		#endregion

		#region properties
		/// <summary>
		/// Capacity of the collection
		/// </summary>
		/// <remarks>
		/// Capacity is the allocated size of internal item storage. Setting capacity to
		/// a lower value than Count is illegal. If a collection is resized over and over
		/// again, performance can be improved by preemptively allocating more capacity.
		/// </remarks>
		/// <exception cref="BaseArgumentOutOfRangeException">value is less than Count</exception>
		public virtual int Capacity
		{
			get
			{
				// This is the allocated length, not the number of elements; the slots past Count
				// are kept at null.
				return _data.Items.Length;
			}
			set
			{
				// Shrinking below Count would drop live elements, so it is refused before any
				// reallocation happens.
				if (value < _data.Count)
					throw new BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");
				// Setting the current length does nothing; setting 0 (legal only when Count is 0)
				// allocates DefaultCapacity slots instead of an empty array.
				_data.SetCapacity(value);
			}
		}

		/// <summary>
		/// Number of elements in the collection
		/// </summary>
		public int Count
		{
			get
			{
				return _data.Count;
			}
		}

		/// <summary>
		/// Specifies a fixed-size collection
		/// </summary>
		/// <remarks>
		/// Fixed-size collections reject calls to Add, Insert, and RemoveAt
		/// resulting in NotSupportedException
		/// </remarks>
		public virtual bool IsFixedSize
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Specifies a read-only collection
		/// </summary>
		/// <remarks>
		/// Read-only collections always reject calls to Add, Insert, RemoveAt,
		/// and the index setter, resulting in NotSupportedException
		/// </remarks>
		public virtual bool IsReadOnly
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Specifies whether access/modification is synchronized (thread-safe)
		/// </summary>
		public bool IsSynchronized
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Specifies a unique collection
		/// </summary>
		/// <remarks>
		/// Unique collections always reject attempts to add an element that is
		/// already contained in the collection, resulting in NotSupportedException.
		/// 
		/// Membership is determined by reference. If an existing
		/// collection is made unique, it must not currently contain duplicates.
		/// Changing this property has no effect on Capacity.
		/// </remarks>
		public virtual bool IsUnique
		{
			get
			{
				return _data.IsUnique;
			}
			set
			{
				// Turning the flag off, or setting it to the value it already has, needs no scan.
				if (value == _data.IsUnique)
					return;
				// The existing elements are checked before the flag changes, so a failed check
				// leaves the collection non-unique.
				if (value)
					ValidateUnique();
				_data.IsUnique = value;
			}
		}

		/// <summary>
		/// Indexer for the collection
		/// </summary>
		/// <value>BaseTerrainShaper at the given index. Read-only collections reject
		/// the setter, resulting in NotSupportedException</value>
		/// <exception cref="BaseArgumentOutOfRangeException">index is negative</exception>
		/// <exception cref="BaseArgumentOutOfRangeException">index is equal to or greater than Count</exception>
		/// <exception cref="NotSupportedException">collection is read-only</exception>
		/// <exception cref="NotSupportedException">value is already present in a unique collection</exception>
		public virtual BaseTerrainShaper this[int index]
		{
			get
			{
				if (index < 0)
					throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
				if (index >= _data.Count)
					throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
			
				return _data.Items[index];
			}

			set
			{
				if (index < 0)
					throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
				if (index >= _data.Count)
					throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
				// The check is given the target index so that assigning an element to the slot it
				// already holds is allowed.
				if (_data.IsUnique)
					ValidateUnique(value, index);
			
				_data.Items[index] = value;
			}
		}

		/// <summary>
		/// This member supports the .NET Framework infrastructure and is not intended to
		/// be used directly from your code
		/// </summary>
		object System.Collections.IList.this[int index]
		{
			get
			{
				return this[index];
			}
			set
			{
				// A value that is not a BaseTerrainShaper fails in the cast with
				// InvalidCastException before any range check.
				this[index] = (BaseTerrainShaper)value;
			}
		}

		/// <summary>
		/// Object that can be used to synchronize access to the collection
		/// </summary>
		public object SyncRoot
		{
			get
			{
				// Returns the shared storage object, not this wrapper, so a read-only view and its
				// source lock on the same object.
				return _data;
			}
		}
		#endregion

		#region methods
		/// <summary>
		/// Add an element to end of the collection
		/// </summary>
		/// <param name="value">BaseTerrainShaper to add</param>
		/// <returns>The zero-based index of the added element</returns>
		/// <remarks>
		/// No checks are made to see if the collection already contains value
		/// that is, duplication is allowed. Unique collections reject duplicates,
		/// resulting in NotSupportedException
		/// </remarks>
		/// <exception cref="NotSupportedException">collection is read-only</exception>
		/// <exception cref="NotSupportedException">value is already present in a unique collection</exception>
		public virtual int Add(BaseTerrainShaper value)
		{
			// The duplicate check runs before any growth, so a rejected value leaves both Count
			// and Capacity unchanged.
			if (_data.IsUnique)
				ValidateUnique(value);
		
			int count = _data.Count;
			// Grows only when full; for example Count 16 with Capacity 16 doubles the storage to
			// 32.
			if (count == _data.Items.Length)
				_data.EnsureCapacity(count + 1);
			_data.Items[count] = value;
			// The post-increment returns the index the value was stored at, which is the old
			// Count.
			return _data.Count++;
		}

		/// <summary>
		/// This member supports the .NET Framework infrastructure and is not intended to
		/// be used directly from your code
		/// </summary>
		int System.Collections.IList.Add(object value)
		{
			return Add((BaseTerrainShaper)value);
		}

		/// <summary>
		/// Append elements of the given collection to the end of this collection
		/// </summary>
		/// <param name="collection">collection to append from</param>
		/// <exception cref="BaseArgumentNullException">collection is null</exception>
		/// <exception cref="NotSupportedException">ReadOnly</exception>
		/// <exception cref="NotSupportedException">collection is unique and an element
		/// is already present</exception>
		/// <remarks>
		/// Nothing is modified in the case of an exception being thrown
		/// </remarks>
		public virtual void AddRange(BaseTerrainShaperList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException("collection");
		
			// Reads the source storage directly with its Count, so only the first Count slots are
			// used and the spare slots are skipped.
			AddHelper(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Append elements of the given array to the end of this collection
		/// </summary>
		/// <param name="array">array to append from</param>
		/// <exception cref="BaseArgumentNullException">array is null</exception>
		/// <exception cref="NotSupportedException">ReadOnly</exception>
		/// <exception cref="NotSupportedException">collection is unique and an element
		/// is already present</exception>
		/// <remarks>
		/// Nothing is modified in the case of an exception being thrown
		/// </remarks>
		public virtual void AddRange(BaseTerrainShaper[] array)
		{
			if (array == null)
				throw new BaseArgumentNullException("array");
		
			AddHelper(array, array.Length);
		}

		/// <summary>
		/// Perform a binary search of the entire sorted collection for a value using the
		/// specified comparer.
		/// </summary>
		/// <param name="value">value to search for</param>
		/// <param name="comparer">IComparer to use</param>
		/// <returns>Index of value, or bitwise complement of nearest element if not found</returns>
		/// <remarks>
		/// If the collection does not contain the search value, BinarySearch returns a negative
		/// number that is the bitwise complement of the index of the next element that is
		/// larger than value, or, if there is no larger element, the bitwise complement of Count.
		/// 
		/// The collection must already be sorted according to the comparer implementation;
		/// otherwise, the result is incorrect.
		/// </remarks>
		public int BinarySearch(BaseTerrainShaper value, System.Collections.IComparer comparer)
		{
			// The search is limited to the first Count slots so that the null padding past Count
			// is never compared.
			return System.Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
		}

		/// <summary>
		/// Perform a binary search of a range of a sorted collection for a value using the
		/// specified comparer.
		/// </summary>
		/// <param name="index">Index of range to search</param>
		/// <param name="count">length of range</param>
		/// <param name="value">value to search for</param>
		/// <param name="comparer">IComparer to use</param>
		/// <returns>Index of value, or bitwise complement of nearest element if not found</returns>
		/// <exception cref="BaseArgumentOutOfRangeException">index is negative</exception>
		/// <exception cref="BaseArgumentOutOfRangeException">count is negative</exception>
		/// <exception cref="ArgumentException">region is an invalid range</exception>
		/// <remarks>
		/// If the collection does not contain the search value, BinarySearch returns a negative
		/// number that is the bitwise complement of the index of the next element that is
		/// larger than value, or, if there is no larger element, the bitwise complement of
		/// the end of the range.
		/// 
		/// The collection must already be sorted according to the comparer implementation;
		/// otherwise, the result is incorrect.
		/// </remarks>
		public int BinarySearch(int index, int count, BaseTerrainShaper value, System.Collections.IComparer comparer)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			// The range must end at or before Count. For example, with Count 5, index 3 and count
			// 2 is accepted, but index 3 and count 3 is rejected.
			if (index + count > _data.Count)
				throw new System.ArgumentException("Arguments denote invalid range of elements.");
		
			return System.Array.BinarySearch(_data.Items, index, count, value, comparer);
		}

		/// <summary>
		/// Remove all elements from the collection
		/// </summary>
		/// <exception cref="NotSupportedException">ReadOnly</exception>
		public virtual void Clear()
		{
			if (_data.Count == 0)
				return;
			// Clears the used slots so that removed elements hold no references in the storage;
			// Capacity is kept.
			System.Array.Clear(_data.Items, 0, _data.Count);
			_data.Count = 0;
		}

		/// <summary>
		/// Clones the collection
		/// </summary>
		/// <returns>A new collection containing the same elements</returns>
		public virtual object Clone()
		{
			// Sized to Count, so the clone starts with no spare capacity.
			var clone = new BaseTerrainShaperList(_data.Count);
			// This is a shallow copy: the clone holds the same element references as this
			// collection.
			Array.Copy(_data.Items, 0, clone._data.Items, 0, _data.Count);
			clone._data.Count = _data.Count;
			// The unique setting is copied directly because the source already obeys it, so no new
			// duplicate scan is needed.
			clone._data.IsUnique = _data.IsUnique;
			return clone;
		}

		/// <summary>
		/// Determine whether the collection contains a given value
		/// </summary>
		/// <param name="value">BaseTerrainShaper to find</param>
		/// <returns>True if value is found in the collection</returns>
		public bool Contains(BaseTerrainShaper value)
		{
			return (IndexOf(value) >= 0);
		}

		/// <summary>
		/// This member supports the .NET Framework infrastructure and is not intended to
		/// be used directly from your code
		/// </summary>
		bool System.Collections.IList.Contains(object value)
		{
			return Contains((BaseTerrainShaper)value);
		}

		/// <summary>
		/// Clones the collection, as well as each element in the collection
		/// </summary>
		/// <returns>A deep copy of the collection</returns>
		public BaseTerrainShaperList Copy()
		{
			int count = _data.Count;
			// The new list is not unique, whatever the setting of this one.
			BaseTerrainShaperList clone = new BaseTerrainShaperList(count);
			BaseTerrainShaper[] itemsArray = _data.Items;
			BaseTerrainShaper[] cloneArray = clone._data.Items;
			for (int i = 0; i < count; ++i)
			{
				// Null entries stay null in the copy; every other element is cloned through
				// BaseObject.Clone.
				if (itemsArray[i] != null)
					cloneArray[i] = (BaseTerrainShaper)((BaseObject)itemsArray[i]).Clone();
			}
			// Count is set only after all clones succeed; if one clone throws, the caller never
			// receives the partly filled list.
			clone._data.Count = count;
			return clone;
		}

		/// <summary>
		/// Copy the collection to a one-dimensional array, starting at the beginning
		/// of the array
		/// </summary>
		/// <param name="array">target array</param>
		/// <exception cref="BaseArgumentNullException">array is null</exception>
		/// <exception cref="ArgumentException">The number of elements in the source collection is
		/// greater than the length of the destination array</exception>
		public void CopyTo(BaseTerrainShaper[] array)
		{
			((System.Collections.ICollection)this).CopyTo(array, 0);
		}

		/// <summary>
		/// Copy the collection to a one-dimensional array, starting at the given start
		/// index of the array
		/// </summary>
		/// <param name="array">target array</param>
		/// <param name="arrayIndex">Start of the range to receive the copied elements</param>
		/// <exception cref="BaseArgumentNullException">array is null</exception>
		/// <exception cref="BaseArgumentOutOfRangeException">arrayIndex is negative</exception>
		/// <exception cref="ArgumentException">arrayIndex is equal to or greater
		/// than array length</exception>
		/// <exception cref="ArgumentException">The number of elements in the source collection is
		/// greater than the available space from arrayIndex to the end of the destination array</exception>
		public void CopyTo(BaseTerrainShaper[] array, int arrayIndex)
		{
			((System.Collections.ICollection)this).CopyTo(array, arrayIndex);
		}

		/// <summary>
		/// This member supports the .NET Framework infrastructure and is not intended to
		/// be used directly from your code
		/// </summary>
		void System.Collections.ICollection.CopyTo(System.Array array, int arrayIndex)
		{
			// Checks null, rank, start index and free space before anything is written into the
			// target.
			_data.CheckTargetArray(array, arrayIndex);
			System.Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
		}

		/// <summary>
		/// Return an enumerator that iterates over all elements in the collection
		/// </summary>
		public IBaseTerrainShaperEnumerator GetEnumerator()
		{
			// The enumerator reads the shared storage and records the current Count, so a change
			// in Count during enumeration makes it throw.
			return new Enumerator(_data);
		}

		/// <summary>
		/// This member supports the .NET Framework infrastructure and is not intended to
		/// be used directly from your code
		/// </summary>
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return (System.Collections.IEnumerator)GetEnumerator();
		}

		/// <summary>
		/// Return the zero-based index of the first occurrence of a value in the collection
		/// </summary>
		/// <param name="value">The object to locate in the collection</param>
		/// <returns>The zero-based index of the first occurrence of value within the collection,
		/// if found; otherwise, –1</returns>
		public int IndexOf(BaseTerrainShaper value)
		{
			int count = _data.Count;
			BaseTerrainShaper[] elements = _data.Items;
			// A null value is searched for as its own case, so the non-null loop never has to
			// handle a null search value.
			if (value == null)
			{
				for (int i = 0; i < count; ++i)
				{
					if (elements[i] == null)
						return i;
				}
				return -1;
			}
			for (int i = 0; i < count; ++i)
			{
				// Matches are found by reference comparison, which is the membership rule that
				// unique collections rely on.
				if (value == elements[i])
					return i;
			}
			return -1;
		}

		/// <summary>
		/// This member supports the .NET Framework infrastructure and is not intended to
		/// be used directly from your code
		/// </summary>
		int System.Collections.IList.IndexOf(object value)
		{
			return IndexOf((BaseTerrainShaper)value);
		}

		/// <summary>
		/// Insert an element into the collection at the specified index
		/// </summary>
		/// <param name="index">Index at which to insert value</param>
		/// <param name="value">BaseTerrainShaper to insert</param>
		/// <exception cref="BaseArgumentOutOfRangeException">index is negative</exception>
		/// <exception cref="BaseArgumentOutOfRangeException">index is greater then Count</exception>
		/// <exception cref="NotSupportedException">ReadOnly</exception>
		/// <exception cref="NotSupportedException">value is already present in a unique collection</exception>
		/// <remarks>
		/// No checks are made to see if the collection already contains value
		/// that is, duplication is allowed. Unique collections reject duplicates,
		/// resulting in NotSupportedException. Shifts existing elements with
		/// indices greater than or equal to index to make room for the new element.
		/// This can be an expensive operation.
		/// </remarks>
		public virtual void Insert(int index, BaseTerrainShaper value)
		{
			int count = _data.Count;
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (index > count)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");
			// The duplicate check comes before growing and shifting, so a rejected insert leaves
			// the storage untouched.
			if (_data.IsUnique)
				ValidateUnique(value);
			if (count == _data.Items.Length)
				_data.EnsureCapacity(count + 1);
			// When index equals Count the new value is simply appended and nothing needs to move.
			// For example, inserting at 2 when Count is 5 moves 3 elements up by one.
			if (index < count)
				System.Array.Copy(_data.Items, index, _data.Items, index + 1, count - index);
			_data.Items[index] = value;
			_data.Count++;
		}

		/// <summary>
		/// This member supports the .NET Framework infrastructure and is not intended to
		/// be used directly from your code
		/// </summary>
		void System.Collections.IList.Insert(int index, object value)
		{
			Insert(index, (BaseTerrainShaper)value);
		}

		/// <summary>
		/// Creates a read-only wrapper around a collection
		/// </summary>
		/// <param name="collection">Collection to wrap</param>
		/// <returns>Read-only wrapper collection</returns>
		/// <exception cref="BaseArgumentNullException">collection is null</exception>
		public static BaseTerrainShaperList ReadOnly(BaseTerrainShaperList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException("collection");
			// The wrapper shares this collection's Data and does not copy it, so later changes to
			// the source can be seen through the wrapper.
			return new ReadOnlyBaseTerrainShaperList(collection._data);
		}

		/// <summary>
		/// Remove the first occurrence of this element from the collection
		/// </summary>
		/// <param name="value">BaseTerrainShaper to remove</param>
		/// <exception cref="NotSupportedException">ReadOnly</exception>
		public void Remove(BaseTerrainShaper value)
		{
			int index = IndexOf(value);
			// A value that is not found is ignored without an error.
			if (index >= 0)
				RemoveAt(index);
		}

		/// <summary>
		/// This member supports the .NET Framework infrastructure and is not intended to
		/// be used directly from your code
		/// </summary>
		void System.Collections.IList.Remove(object value)
		{
			Remove((BaseTerrainShaper)value);
		}

		/// <summary>
		/// Remove the element at the given index from the collection
		/// </summary>
		/// <param name="index">Index of element to remove</param>
		/// <exception cref="BaseArgumentOutOfRangeException">index is negative</exception>
		/// <exception cref="BaseArgumentOutOfRangeException">index equals or is greater
		/// than Count</exception>
		/// <exception cref="NotSupportedException">ReadOnly</exception>
		/// <remarks>
		/// Shifts the element currently at that index (if any) and any subsequent elements
		/// to the left (subtracts one from their indices) . This can be an expensive operation.
		/// </remarks>
		public virtual void RemoveAt(int index)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (index >= _data.Count)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
		
			int count;
			BaseTerrainShaper[] itemsArray;
			// Count is reduced first, so count now equals the index of the last slot, which is
			// freed after the shift.
			count = --_data.Count;
			itemsArray = _data.Items;
			// For example, with Count 5 and index 1, count becomes 4 and the 3 elements at indices
			// 2 to 4 move down one place.
			if (index < count)
				System.Array.Copy(itemsArray, index + 1, itemsArray, index, count - index);
			// The freed last slot is nulled so that it does not keep a reference to the element
			// that was moved out of it.
			itemsArray[count] = null;
		}

		/// <summary>
		/// Removes a range of elements from the collection
		/// </summary>
		/// <param name="index">Start of range to remove</param>
		/// <param name="count">length of range</param>
		/// <exception cref="BaseArgumentOutOfRangeException">index is negative</exception>
		/// <exception cref="BaseArgumentOutOfRangeException">count is negative</exception>
		/// <exception cref="ArgumentException">region is an invalid range</exception>
		public virtual void RemoveRange(int index, int count)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if (index + count > _data.Count)
				throw new System.ArgumentException("Arguments denote invalid range of elements.");
		
			if (count == 0)
				return;
			// For example, with Count 10, index 2 and count 3, Count becomes 7 and the 5 elements
			// at indices 5 to 9 move down to index 2.
			_data.Count -= count;
			if (index < _data.Count)
				System.Array.Copy(_data.Items, index + count, _data.Items, index, _data.Count - index);
			// Nulls the count slots just past the new Count, which now hold old or duplicate
			// references.
			System.Array.Clear(_data.Items, _data.Count, count);
		}

		/// <summary>
		/// Reverse all elements in the collection
		/// </summary>
		/// <exception cref="NotSupportedException">ReadOnly</exception>
		public virtual void Reverse()
		{
			if (_data.Count > 1)
				System.Array.Reverse(_data.Items, 0, _data.Count);
		}

		/// <summary>
		/// Reverse the elements in a range of the collection
		/// </summary>
		/// <param name="index">Start of range to reverse</param>
		/// <param name="count">number of elements to include in the reverse</param>
		/// <exception cref="BaseArgumentOutOfRangeException">index is negative</exception>
		/// <exception cref="BaseArgumentOutOfRangeException">count is negative</exception>
		/// <exception cref="ArgumentException">region is an invalid range</exception>
		/// <exception cref="NotSupportedException">collection is read-only</exception>
		public virtual void Reverse(int index, int count)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if (index + count > _data.Count)
				throw new System.ArgumentException("Arguments denote invalid range of elements.");
		
			// A range of 0 or 1 elements is already in reverse order, so it is left alone.
			if (count > 1 && _data.Count > 1)
				System.Array.Reverse(_data.Items, index, count);
		}

		/// <summary>
		/// Sort the elements in the entire collection using the elements' IComparable implementation.
		/// </summary>
		/// <remarks>
		/// The default comparer is used. Elements that evaluate as equal
		/// are not guaranteed to retain their relative order.
		/// </remarks>
		/// <exception cref="InvalidOperationException">One or more elements does not have an
		/// IComparable implementation.</exception>
		public virtual void Sort()
		{
			if (_data.Count > 1)
				Array.Sort<BaseTerrainShaper>(_data.Items, 0, _data.Count);
		}

		/// <summary>
		/// Sort the elements in the entire collection using the specified comparer.
		/// </summary>
		/// <param name="comparer">IComparer to use</param>
		/// <remarks>
		/// When sorting, elements that evaluate as equal are not
		/// guaranteed to retain their relative order.
		/// </remarks>
		public virtual void Sort(System.Collections.IComparer comparer)
		{
			if (_data.Count > 1)
				System.Array.Sort(_data.Items, 0, _data.Count, comparer);
		}

		/// <summary>
		/// Sort the elements in a section of the collection using the specified comparer.
		/// </summary>
		/// <param name="index">Start of range to sort</param>
		/// <param name="count">length of range to sort</param>
		/// <param name="comparer">IComparer to use</param>
		/// <exception cref="BaseArgumentOutOfRangeException">index is negative</exception>
		/// <exception cref="BaseArgumentOutOfRangeException">count is negative</exception>
		/// <exception cref="ArgumentException">region is an invalid range</exception>
		/// <exception cref="NotSupportedException">collection is read-only</exception>
		/// <remarks>
		/// When sorting, elements that evaluate as equal are not
		/// guaranteed to retain their relative order.
		/// </remarks>
		public virtual void Sort(int index, int count, System.Collections.IComparer comparer)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if (index + count > _data.Count)
				throw new System.ArgumentException("Arguments denote invalid range of elements.");

			if (count > 1 && _data.Count > 1)
				System.Array.Sort(_data.Items, index, count, comparer);
		}

		/// <summary>
		/// Copy the elements of the collection into a new packed array
		/// </summary>
		/// <returns>New array containing the elements of the collection</returns>
		public BaseTerrainShaper[] ToArray()
		{
			BaseTerrainShaper[] array = new BaseTerrainShaper[_data.Count];
			// The new array is exactly Count long, so it has no spare slots.
			System.Array.Copy(_data.Items, array, _data.Count);
			return array;
		}

		/// <summary>
		/// Reallocate the collection so the capacity is exactly equal to Count
		/// </summary>
		public virtual void TrimToSize()
		{
			// When Count is 0 this gives DefaultCapacity slots, not 0, because SetCapacity
			// replaces a zero capacity with DefaultCapacity.
			_data.SetCapacity(_data.Count);
		}
		#endregion

		#region private support methods
		private void AddHelper(BaseTerrainShaper[] sourceArray, int sourceCount)
		{
			// An empty source returns before the unique check, and before any growth is done.
			if (sourceCount == 0)
				return;
			// Each of the sourceCount elements is checked against the list and against the elements
			// before it in the source.
			if (_data.IsUnique)
			{
				for (int i = 0; i < sourceCount; i++)
				{
					ValidateUnique(sourceArray[i]);
					for (int j = 0; j < i; j++)
					{
						if (sourceArray[j] == sourceArray[i])
							throw new System.NotSupportedException("Unique collections cannot contain duplicate elements.");
					}
				}
			}
			// For example, with Count 10, Capacity 16 and 50 new elements, the minimum is 60;
			// doubling gives 32, so the capacity becomes 60.
			if (_data.Count + sourceCount > _data.Items.Length)
				_data.EnsureCapacity(_data.Count + sourceCount);
			System.Array.Copy(sourceArray, 0, _data.Items, _data.Count, sourceCount);
			_data.Count += sourceCount;
		}

		/// <summary>
		/// Checks the whole collection at once: an element whose first occurrence is at a lower
		/// index than its own position is a duplicate.
		/// </summary>
		private void ValidateUnique()
		{
			BaseTerrainShaper[] elements = _data.Items;
			// Index 0 is not checked on its own, because any duplicate of it is found when its
			// later copy is checked.
			for (int i = _data.Count - 1; i > 0; i--)
			{
				if (IndexOf(elements[i]) < i)
					throw new System.InvalidOperationException("Collection cannot contain duplicate elements.");
			}
		}

		/// <summary>
		/// Used when adding a new element: any existing match, by reference, is rejected.
		/// </summary>
		private void ValidateUnique(BaseTerrainShaper value)
		{
			if (IndexOf(value) >= 0)
				throw new System.NotSupportedException("Unique collections cannot contain duplicate elements.");
		}

		/// <summary>
		/// Used when replacing an element: a match is allowed only at the slot being replaced.
		/// </summary>
		private void ValidateUnique(BaseTerrainShaper value, int index)
		{
			int ix = IndexOf(value);
			if (ix >= 0 &&
				ix != index)
				throw new System.NotSupportedException("Unique collections cannot contain duplicate elements.");
		}
		#endregion

		#region nested types
		/// <summary>
		/// The storage type and its fields keep their names, which are relied on when the data is
		/// serialized.
		/// </summary>
		[NotObfuscate]
		[Serializable]
		private sealed class Data
		{
			[NotObfuscate]
			public const int DefaultCapacity = 16;
			[NotObfuscate]
			public BaseTerrainShaper[] Items;
			[NotObfuscate]
			public int Count;
			[NotObfuscate]
			public bool IsUnique;

			/// <summary>
			/// Checks that the target can take all Count elements starting at arrayIndex.
			/// </summary>
			public void CheckTargetArray(Array array, int arrayIndex)
			{
				if (array == null)
					throw new BaseArgumentNullException("array");
				if (array.Rank > 1)
					throw new ArgumentException("Argument cannot be multidimensional.", nameof(array));
				// Copying an empty collection to index 0 is allowed even for a zero-length array,
				// which the length check below would otherwise reject.
				if (arrayIndex == 0 && Count == 0)
					return;
				if (arrayIndex < 0)
					throw new BaseArgumentOutOfRangeException("arrayIndex", arrayIndex, "Argument cannot be negative.");
				if (arrayIndex >= array.Length)
					throw new ArgumentException("Argument must be less than array length.", nameof(arrayIndex));
				// For example, with Count 4, a 10-element array and arrayIndex 7, only 3 slots are
				// free, so the copy is refused.
				if (Count > array.Length - arrayIndex)
					throw new ArgumentException("Argument section must be large enough for collection.", nameof(array));
			}
		
			public void EnsureCapacity(int minimum)
			{
				// An empty array grows straight to DefaultCapacity; any other array doubles in
				// length, for example 16 becomes 32.
				int capacity =
					(Items.Length == 0) ?
						DefaultCapacity :
						Items.Length * 2;
				// Doubling can still be too small for a large range being added, so the requested
				// minimum wins in that case.
				if (capacity < minimum)
					capacity = minimum;
				SetCapacity(capacity);
			}
		
			public void SetCapacity(int capacity)
			{
				if (capacity == Items.Length)
					return;
				// A zero capacity is replaced by DefaultCapacity slots, so the storage never ends
				// up as an empty array here.
				if (capacity == 0)
				{
					Items = new BaseTerrainShaper[DefaultCapacity];
					return;
				}
				BaseTerrainShaper[] array = new BaseTerrainShaper[capacity];
				// Only the live elements are copied; the new slots past Count start as null.
				Array.Copy(Items, array, Count);
				Items = array;
			}
		}

		/// <summary>
		/// Takes a snapshot of Count when it is created; _endIx is where enumeration stops.
		/// </summary>
		[Serializable]
		private sealed class Enumerator: IBaseTerrainShaperEnumerator, System.Collections.IEnumerator
		{
			private readonly Data _data;
			private int _endIx;
			private int _position;
		
			internal Enumerator(Data data)
			{
				_data = data;
				_endIx = data.Count;
				_position = -1;
			}

			public BaseTerrainShaper Current
			{
				get
				{
					// Before the first MoveNext, after the last element, or after the collection
					// shrinks, there is no current element and reading one throws.
					if (_position < 0 || _position >= _data.Count)
						throw new System.InvalidOperationException("Enumerator is not on a collection element.");
					return _data.Items[_position];
				}
			}

			object System.Collections.IEnumerator.Current
			{
				get
				{
					return Current;
				}
			}

			public bool MoveNext()
			{
				// Only a change in Count is treated as a modification; replacing elements through
				// the indexer does not invalidate the enumerator.
				if (_endIx != _data.Count)
					throw new System.InvalidOperationException("Enumerator invalidated by modification to collection.");
				return (++_position < _endIx);
			}

			public void Reset()
			{
				// Reset takes a new Count snapshot, so the enumerator can be used again after the
				// collection has been changed.
				_endIx = _data.Count;
				_position = -1;
			}
		}

		/// <summary>
		/// A view over another list's Data: reads go to the shared storage, and every method that
		/// would change it throws NotSupportedException.
		/// </summary>
		private sealed class ReadOnlyBaseTerrainShaperList: BaseTerrainShaperList
		{
			public ReadOnlyBaseTerrainShaperList(Data data): base(data)
			{
			}

			#region BaseTerrainShaperList

			public override int Capacity
			{
				get
				{
					return base.Capacity;
				}
				set
				{
					throw new System.NotSupportedException("Read-only collections cannot be modified.");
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
					throw new System.NotSupportedException("Read-only collections cannot be modified.");
				}
			}

			public override BaseTerrainShaper this[int index]
			{
				get
				{
					return base[index];
				}
				set
				{
					throw new System.NotSupportedException("Read-only collections cannot be modified.");
				}
			}
		
			public override int Add(BaseTerrainShaper value)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}
		
			public override void AddRange(BaseTerrainShaperList collection)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}
		
			public override void AddRange(BaseTerrainShaper[] array)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Clear()
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override object Clone()
			{
				// The base clone copies the elements into new storage, and that storage is then
				// wrapped again, so the clone is a read-only view that no other list shares.
				return new ReadOnlyBaseTerrainShaperList(((BaseTerrainShaperList)base.Clone())._data);
			}

			public override void Insert(int index, BaseTerrainShaper value)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void RemoveAt(int index)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void RemoveRange(int index, int count)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Reverse()
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Reverse(int index, int count)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Sort()
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Sort(System.Collections.IComparer comparer)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Sort(int index, int count, System.Collections.IComparer comparer)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}
			#endregion

			public override void TrimToSize()
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}
		}
		#endregion
		#region private fields

		/// <summary>
		/// This is shared with read-only wrappers and enumerators, so it is never replaced after
		/// construction.
		/// </summary>
		[NotObfuscate] private readonly Data _data;
		#endregion
	}
	#endregion
}
