using System;
using System.Collections;
using NineRays.Obfuscator;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Collections
{
	/// <summary>
	/// Implements dynamically-sized arrays.
	/// Synchronization is the responsibility of the user.
	/// </summary>
	/// <remarks>
	/// Elements are located by reference; uniqueness is checked the same way.
	/// </remarks>
	[Serializable]
	public class Measurement3DList: IMeasurement3DList, IMeasurement3DCollection, IList, ICollection, IEnumerable, ICloneable
  {
    #region КОНСТРУКТОРЫ
		/// <summary>
		/// Represents internal storage. This class cannot be inherited.
		/// </summary>
		[Serializable]
		[NotObfuscate]
		private sealed class Data
		{
			/// <summary>
			/// Represents default capacity for new and empty collections.
			/// </summary>
			[NotObfuscate]
			public const int DefaultCapacity = 16;

			/// <summary>
			/// Points to the buffer where collection items are stored. 
			/// </summary>
			[NotObfuscate]
			public Measurement3D[] Items;

			/// <summary>
			/// Represents number of items in collection.
			/// The value can never exceed array length.
			/// </summary>
			[NotObfuscate]
			public int Count;

			/// <summary>
			/// Represents flag indicating whether collection cannot contain
			/// duplicate elements. The value can be altered at any time.
			/// </summary>
			/// <remarks>
			/// <para>Duplication is determined by reference equality.</para>
			/// </remarks>
			[NotObfuscate]
			public bool IsUnique;

			/// <summary>
			/// Determines whether parameter "array" can receive <see
			/// cref="Count"/> items beginning from "arrayIndex".
			/// </summary>
			/// <exception cref="BaseArgumentNullException">
			/// If <paramref name="array"/> is null.
			/// </exception>
			/// <exception cref="ArgumentException">
			/// If <paramref name="array"/> is multidimensional or 
			/// <paramref name="arrayIndex"/> is greater or 
			/// equal to <paramref name="array"/> length or section starting 
			/// from <paramref name="arrayIndex"/> is too small to hold <see 
			/// cref="Measurement3DList"/> items.
			/// </exception>
			/// <exception cref="BaseArgumentOutOfRangeException">
			/// If <paramref name="arrayIndex"/> is negative.
			/// </exception>
			public void CheckTargetArray(Array array, int arrayIndex)
			{
				if (array == null)
					throw new BaseArgumentNullException("array");

				if (array.Rank > 1)
					throw new ArgumentException("Argument cannot be multidimensional.",
						"array");

				// When collection is empty allow arrayIndex to be anything. 
				if ((arrayIndex == 0 && Count == 0) == false)
				{
					if (arrayIndex < 0)
					{
						throw new BaseArgumentOutOfRangeException("arrayIndex",
							arrayIndex, "Argument cannot be negative.");
					}

					// This rejects arrayIndex equal to the array length even when nothing would be
					// copied. The only exemption is the empty-list, index-zero case above.
					if (arrayIndex >= array.Length)
					{
						throw new ArgumentException(
							"Argument must be less than array length.", "arrayIndex");
					}

					// The check is written as a subtraction so that Count + arrayIndex is never
					// computed, which could overflow. For example, Count 5, length 10 and
					// arrayIndex 6 leave only 4 slots and throw.
					if (Count > array.Length - arrayIndex)
					{
						throw new ArgumentException("Argument section " 
							+ "must be large enough for collection.", "array");
					}
				}
			}

			/// <summary>
			/// Ensures that internal array can store at least minimum
			/// items.
			/// </summary>
			/// <param name="minimum">
			/// Minimum items to store.
			/// </param>
			public void EnsureCapacity(int minimum)
			{
				// Does twice larger until minimum is reached.
				int capacity = this.Items.Length == 0 ? 
					DefaultCapacity : this.Items.Length * 2;

				if (capacity < minimum)
					capacity = minimum;

				this.SetCapacity(capacity);
			}

			/// <summary>
			/// Set internal array capacity to specified value.
			/// </summary>
			/// <param name="capacity">
			/// New capacity value.
			/// </param>
			public void SetCapacity(int capacity)
			{
				// When the length is unchanged, this returns early and avoids reallocating the
				// array.
				if (capacity == this.Items.Length)
					return;
				
				// When becomes zero set to default.
				if (capacity == 0)
				{
					this.Items = new Measurement3D[DefaultCapacity];
				}
				else
				{
					Measurement3D[] items = new Measurement3D[capacity];
					
					// Only the live items are copied. Callers must never request a capacity below
					// Count; the Capacity setter enforces this, and TrimToSize passes Count
					// exactly.
					Array.Copy(this.Items, items, this.Count);
					
					this.Items = items;
				}
			}
		}

		/// <summary>
		/// Represents internal storage.
		/// </summary>
		[NotObfuscate]
		private readonly Data _data;
		
		/// <summary>
		/// Initializes new instance of <see cref="Measurement3DList"/> class. 
		/// Uses <param name="data"/> to store collection.
		/// </summary>
		/// <param name="data">
		/// Data storage.
		/// </param>
		private Measurement3DList(Data data)
		{
			this._data = data;
		}

		/// <summary>
		/// Initializes new instance of <see cref="Measurement3DList"/> class. 
		/// Capacity is set to default.
		/// </summary>
		public Measurement3DList()
		{
			this._data = new Data();
			this._data.Items = new Measurement3D[Data.DefaultCapacity];
		}

		/// <summary>
		/// Initializes new instance of <see cref="Measurement3DList"/> class. 
		/// Capacity is set to specified value.
		/// </summary>
		/// <param name="capacity">
		/// Initial capacity.
		/// </param>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If capacity is negative.
		/// </exception>
		public Measurement3DList(int capacity)
		{
			if (capacity < 0)
			{
				throw new BaseArgumentOutOfRangeException("capacity", capacity, 
					"Argument cannot be negative.");
			}

			this._data = new Data();
			// A capacity of zero is allowed here and creates a zero-length array. EnsureCapacity
			// treats that length as the case for jumping to DefaultCapacity.
			this._data.Items = new Measurement3D[capacity];
		}

		/// <summary>
		/// Initializes new instance of <see cref="Measurement3DList"/> class. 
		/// Copies all items from specified collection to new instance.
		/// </summary>
		/// <param name="collection">
		/// The collection.
		/// </param>
		/// <exception cref="BaseArgumentNullException">
		/// If collection is null.
		/// </exception>
		public Measurement3DList(Measurement3DList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException("collection");
			
			this._data = new Data();
			this._data.Items = new Measurement3D[collection.Count];
			
			// The source's backing array may be longer than its count, so only the first Count
			// slots are copied. The target starts sized to exactly that count. IsUnique starts
			// false, so no duplicate check runs.
			this.AddRangeCore(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Initializes new instance of <see cref="Measurement3DList"/> class. 
		/// Copies all items from specified array to new instance.
		/// </summary>
		/// <param name="array">
		/// An array.
		/// </param>
		/// <exception cref="BaseArgumentNullException">
		/// If array is null.
		/// </exception>
		public Measurement3DList(Measurement3D[] array)
		{
			if (array == null)
				throw new BaseArgumentNullException("array");

			this._data = new Data();
			this._data.Items = new Measurement3D[array.Length];
			
			// The new list is created with capacity equal to array.Length. An empty array gives
			// capacity zero, and the first Add then grows it to DefaultCapacity.
			this.AddRangeCore(array, array.Length);
		}
		#endregion

		#region СВОЙСТВА
		/// <summary>
		/// Gets or sets the capacity of the <see cref="Measurement3DList"/>.
		/// </summary>
		/// <value>
		/// The capacity.
		/// </value>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If <paramref name="value"/> is less than <see cref="Count"/>.
		/// </exception>
		public virtual int Capacity
		{
			get
			{
				return this._data.Items.Length;
			}
			set
			{
				// This keeps the invariant that Count never exceeds the array length.
				if (value < this._data.Count)
				{
					throw new BaseArgumentOutOfRangeException("Capacity", value, 
						"Value cannot be less than Count.");
				}

				this._data.SetCapacity(value);
			}
		}

		/// <summary>
		/// Gets the number of items contained in the <see cref="Measurement3DList"/>.
		/// </summary>
		/// <value>
		/// The count.
		/// </value>
		public int Count
		{
			get
			{
				return this._data.Count;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the <see cref="Measurement3DList"/> 
		/// has a fixed size.
		/// </summary>
		/// <value>
		/// <b>true</b> if this instance is fixed size; otherwise, 
		/// <b>false</b>. Base class implementation always returns <b>false.
		/// </b>
		/// </value>
		public virtual bool IsFixedSize
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the <see cref="Measurement3DList"/> 
		/// is read-only.
		/// </summary>
		/// <value>
		/// <b>true</b> if this instance is read only; otherwise, <b>false</b>. 
		/// Base class implementation always returns <b>false</b>.
		/// </value>
		public virtual bool IsReadOnly
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets a value indicating whether access to the <see cref="Measurement3DList"/> 
		/// is synchronized (thread-safe).
		/// </summary>
		/// <value>
		/// Always <b>false</b>.
		/// </value>
		public bool IsSynchronized
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the <see cref="Measurement3DList"/> 
		/// cannot contain duplicate elements.
		/// </summary>
		/// <value>
		/// <b>true</b> if this instance is unique; otherwise, <b>false</b>. 
		/// </value>
		/// <exception cref="InvalidOperationException">
		/// if collection already contains duplicate elements. To find duplicate
		/// elements use <see cref="IndexOf(Measurement3D)"/>.
		/// </exception>
		/// <remarks>
		/// <para>Duplication is determined by reference equality.</para>
		/// </remarks>
		public virtual bool IsUnique
		{
			get
			{
				return this._data.IsUnique;
			}
			set
			{
				if (value == _data.IsUnique)
					return;

				// Checks for duplicate elements.
				if (value)
					this.EnsureUniqueness();

				this._data.IsUnique = value;
			}
		}
		#endregion

    #region МЕТОДЫ

#region Индексатор
		/// <summary>
		/// Gets or sets the element at the specified index.
		/// </summary>
		public virtual Measurement3D this[int index]
		{
			get
			{
				if (index < 0)
				{
					throw new BaseArgumentOutOfRangeException("index", index,
						"Measurement3DCollection.get[]: Argument cannot be negative.");
				}

				if (index >= this._data.Count)
				{
					throw new BaseArgumentOutOfRangeException("index", index,
					  "Measurement3DCollection.get[]: Argument must be "
					  + "less than Count.");
				}

				return _data.Items[index];
			}
			set
			{
				if (index < 0)
				{
					throw new BaseArgumentOutOfRangeException( "index", index,
						"Measurement3DCollection.set[]: Argument cannot be negative.");
				}

				if (index >= this._data.Count)
				{
					throw new BaseArgumentOutOfRangeException("index", index,
						"Measurement3DCollection.set[]: Argument must be "
						+ "less than Count.");
				}

				// aborts duplicate elements in uniquness collection.
				if (this._data.IsUnique)
					this.EnsureUniqueness(value, index);

				this._data.Items[index] = value;
			}
		}

		object IList.this[int index]
		{
			get
			{
				return this[index];
			}
			set
			{
				// The cast throws InvalidCastException for objects that are not Measurement3D. A
				// null reference passes the cast unchanged.
				this[index] = (Measurement3D)value;
			}
		}
		#endregion

#region SyncRoot
		/// <summary>
		/// Gets an object that can be used to synchronize access to the <see 
		/// cref="Measurement3DList"/>. Returns internal data collection.
		/// </summary>
		/// <value>
		/// The SyncRoot.
		/// </value>
		public object SyncRoot
		{
			get
			{
				// The internal Data instance is returned, so a read-only view and its source list
				// share one SyncRoot and can be locked together.
				return this._data;
			}
		}
		#endregion  

#region Add
		/// <summary>
		/// Adds an object to the end of the <see cref="Measurement3DList"/>.
		/// If <see cref="Measurement3DList"/> is not allowed to have duplicate 
		/// elements the collection will be scanned for one.
		/// </summary>
		/// <param name="value">
		/// The <see cref="Measurement3D"/> to be added to the end of 
		/// the <see cref="Measurement3DList"/>. The value can be null.
		/// </param>
		/// <returns>
		/// The index at which the value has been added.
		/// </returns>
		/// <exception cref="NotSupportedException">
		/// If uniqness is required and the element is already in the collection.
		/// </exception>
		public virtual int Add(Measurement3D value)
		{
			// Checks for duplicate.
			if (this._data.IsUnique)
				this.EnsureUniqueness(value);

			// The new item goes at the old count, and the post-increment on the return line yields
			// that same index. For example, with Count 3 the item lands at index 3, 3 is returned,
			// and Count becomes 4.
			int index = _data.Count;
			
			// Resizes if needed.
			if (index == _data.Items.Length)
				_data.EnsureCapacity(index + 1);
				
			this._data.Items[index] = value;
			
			return this._data.Count++;
		}

		int IList.Add(object value)
		{
			return this.Add((Measurement3D)value);
		}
		#endregion
		
#region AddRange
		/// <summary>
		/// Adds all elements from specified collection to the end of the 
		/// <see cref="Measurement3DList"/>.If <see cref="Measurement3DList"/> 
		/// is not allowed to have duplicate elements the collection will 
		/// be scanned for them.
		/// </summary>
		/// <param name="collection">
		/// The collection to add items from.
		/// </param>
		/// <exception cref="BaseArgumentNullException">
		/// If collection is null.
		/// </exception>
		/// <exception cref="NotSupportedException">
		/// If uniqness is required and an element is already in the collection.
		/// </exception>
		public virtual void AddRange(Measurement3DList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException("collection");
			
			this.AddRangeCore(collection._data.Items, collection.Count);
		}

		
		/// <summary>
		/// Adds all elements from specified array to the end of the
		/// <see cref="Measurement3DList"/>.If <see cref="Measurement3DList"/> 
		/// is not allowed to have duplicate elements the collection will 
		/// be scanned for them.
		/// </summary>
		/// <param name="array">
		/// The array which will be added to the <see cref="Measurement3DList"/>.
		/// </param>
		/// <exception cref="BaseArgumentNullException">
		/// If array is null.
		/// </exception>
		/// <exception cref="NotSupportedException">
		/// If uniqness is required and an element is already in the collection.
		/// </exception>
		public virtual void AddRange(Measurement3D[] array)
		{
			if (array == null)
				throw new BaseArgumentNullException("array");
			
			this.AddRangeCore(array, array.Length);
		}
		#endregion

#region BinarySearch
		/// <summary>
		/// Searches the entire sorted <see cref="Measurement3DList"/> for an
		/// element using specified <see cref="IComparer"/>
		/// and returns the zero-based index of the element.
		/// </summary>
		/// <param name="value">
		/// The <see cref="Measurement3D"/> to locate.
		/// </param>
		/// <param name="comparer">
		/// The implementation to use when comparing elements.
		/// </param>
		/// <returns>
		/// The zero-based index of value in the sorted <see cref="Measurement3DList"/>, 
		/// if value is found; otherwise, a negative number.
		/// </returns>
		public int BinarySearch(Measurement3D value, IComparer comparer)
		{
			// The search covers only the first Count slots, so unused capacity is never compared.
			// The result follows Array.BinarySearch: a negative value is the bitwise complement of
			// the insertion point.
			return Array.BinarySearch(this._data.Items, 0, _data.Count, value, comparer);
		}
		
		
		/// <summary>
		/// Searches a range of elements in the sorted <see cref="Measurement3DList"/> 
		/// for an element using specified <see cref="IComparer" />
		/// and returns the zero-based index of the element.
		/// </summary>
		/// <param name="index">
		/// The zero-based starting index of the range to search.
		/// </param>
		/// <param name="count">
		/// The length of the range to search.
		/// </param>
		/// <param name="value">
		/// The <see cref="Measurement3D" /> to locate in the sorted
		/// <see cref="Measurement3DList"/>.
		/// </param>
		/// <param name="comparer">
		/// The implementation to use when comparing elements.
		/// </param>
		/// <returns>
		/// The zero-based index of value in the sorted <see cref="Measurement3DList"/>, 
		/// if value is found; otherwise, a negative number.
		/// </returns>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If index is negative.
		/// </exception>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If count is negative.
		/// </exception>
		/// <exception cref="ArgumentException">
		/// If index and count do not denote a valid range of elements.
		/// </exception>
		public int BinarySearch(int index, int count, Measurement3D value, 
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

			// Index and count are each checked for being negative first. This sum check then keeps
			// the range inside the live items.
			if (index + count > this._data.Count)
			{
				throw new ArgumentException("Arguments denote invalid " 
					+ "range of elements.");
			}

			return Array.BinarySearch(this._data.Items, index, count, 
				value, comparer);
		}
		#endregion

#region Clear
		/// <summary>
		/// Clears the items.
		/// </summary>
		public virtual void Clear()
		{
			if (this._data.Count == 0)
				return;

			// releases references to items
			Array.Clear(this._data.Items, 0, this._data.Count);

			this._data.Count = 0;
		}
		#endregion

#region Clone
		/// <summary>
		/// Creates shallow copy of the <see cref="Measurement3DList"/>. 
		/// Items receive the same references as original collection items.
		/// </summary>
		/// <returns>
		/// Shallow copy.
		/// </returns>
		public virtual object Clone()
		{
			// The new list is created with capacity equal to Count, which is zero for an empty
			// list. Items are copied by reference, and the IsUnique flag is carried over.
			Measurement3DList list = new Measurement3DList(this._data.Count);
			
			Array.Copy(this._data.Items, 0, list._data.Items, 0, this._data.Count);
			
			list._data.Count = this._data.Count;
			// The flag is set directly instead of through IsUnique, because the source is already
			// known to be free of duplicates and no rescan is needed.
			list._data.IsUnique = this._data.IsUnique;
			
			return list;
		}
		#endregion

#region Contains
		/// <summary>
		/// Determines whether an element is in the <see cref="Measurement3DList"/>.
		/// </summary>
		/// <param name="value">
		/// The value to check for.
		/// </param>
		/// <returns>
		/// <b>true</b> if value is found in the <see cref="Measurement3DList"/>; 
		/// otherwise, <b>false</b>.
		/// </returns>
		public bool Contains(Measurement3D value)
		{
			return IndexOf(value) >= 0;
		}
		
		bool IList.Contains(object value)
		{
			return this.Contains((Measurement3D)value);
		}
	#endregion
	
#region Copy
	/// <summary>
	/// Creates new collection containing deep copies of collection items.
	/// Each element in collection is copied via <see
	/// cref="Measurement3D.Clone()"/>.
	/// </summary>
	/// <returns>
	/// New collection.
	/// </returns>
	public Measurement3DList Copy()
	{
		int count = this._data.Count;
		Measurement3DList list = new Measurement3DList(count);
		
		Measurement3D[] source = this._data.Items;
		Measurement3D[] target = list._data.Items;
		
		for (int i = 0; i < count; i++)
		{
			// Null entries stay null in the copy. Every other item is cloned through
			// Measurement3D.Clone. IsUnique is not copied, so the new list starts with uniqueness
			// off.
			if (source[i] != null)
				target[i] = (Measurement3D)source[i].Clone();
		}
		
		list._data.Count = count;
		
		return list;
	}
   #endregion
	
#region CopyTo
		/// <summary>
		/// Copies the entire <see cref="Measurement3DList "/> to a compatible 
		/// one-dimensional array, starting at index zero of the target array.
		/// </summary>
		/// <param name="array">
		/// One-dimensional <see cref="Array"/> that is the destination of the 
		/// elements copied from <see cref="Measurement3DList "/>.
		/// </param>
		public void CopyTo(Measurement3D[] array)
		{
			((ICollection)this).CopyTo(array, 0);
		}

		/// <summary>
		/// Copies the entire <see cref="Measurement3DList "/> to a compatible 
		/// one-dimensional array, starting at the specified index of the 
		/// target array.
		/// </summary>
		/// <param name="array">
		/// One-dimensional <see cref="Array"/> that is the destination of the 
		/// elements copied from <see cref="Measurement3DList "/>.
		/// </param>
		/// <param name="arrayIndex">
		/// The starting index in array at which copying begins.
		/// </param>
		public void CopyTo(Measurement3D[] array, int arrayIndex)
		{
			((ICollection)this).CopyTo(array, arrayIndex);
		}

		/// <summary>
		/// Copies the <see cref="Measurement3DList "/> to a 
		/// one-dimensional array.
		/// </summary>
		/// <param name="array">
		/// One-dimensional <see cref="Array"/> that is the destination of the 
		/// elements copied from <see cref="Measurement3DList"/>.
		/// </param>
		/// <param name="arrayIndex">
		/// The starting index in target array at which copying begins.
		/// </param>
		void ICollection.CopyTo(Array array, int arrayIndex)
		{
			this._data.CheckTargetArray(array, arrayIndex);
			
			Array.Copy(this._data.Items, 0, array, arrayIndex, this._data.Count);
		}
#endregion
		
#region GetEnumerator
		/// <summary>
		/// Returns an enumerator that iterates through the <see cref="Measurement3DList"/>.
		/// </summary>
		/// <returns>
		/// An <see cref="IMeasurement3DEnumerator"/> for the entire <see cref="Measurement3DList"/>.
		/// </returns>
		public IMeasurement3DEnumerator GetEnumerator()
		{
			// The enumerator holds the Data instance rather than the list. The same counting rule
			// therefore applies to enumerators obtained from a read-only view.
			return new ListEnumerator(this._data);
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return (IEnumerator)this.GetEnumerator();
		}
		#endregion
		
#region IndexOf
		/// <summary>
		/// Searches for the specified element and returns the zero-based 
		/// index of the first occurrence using reference equality.
		/// </summary>
		/// <param name="value">
		/// The element to locate in the <see cref="Measurement3DList"/>. 
		/// The value can be null.
		/// </param>
		/// <returns>
		/// The zero-based index of the first occurrence of value in the entire 
		/// <see cref="Measurement3DList"/>, if found; otherwise, -1.
		/// </returns>
		public int IndexOf(Measurement3D value)
		{
			int count = this._data.Count;
			Measurement3D[] items = this._data.Items;

			if (value == null)
			{
				// Null is searched for separately, because the reference loop below is reached
				// only for non-null values.
				for (int i = 0; i < count; i++)
				{
					if (items[i] == null)
						return i;
				}
				
				return -1;
			}

			for (int i = 0; i < count; i++)
			{
				// The casts to object force reference comparison, even if Measurement3D defines
				// its own equality operator. Equal-looking but distinct objects are not matched.
				if ((object)value == (object)items[i])
				{
					return i;
				}
			}

			return -1;
		}

		int IList.IndexOf(object value)
		{
			return this.IndexOf((Measurement3D)value);
		}
		#endregion

#region Insert
	/// <summary>
	/// Inserts an element into the <see cref="Measurement3DList"/> in a specified
	/// index. If <see cref="Measurement3DList"/> is not allowed to have duplicate 
	/// elements the collection will be scanned for them.
	/// </summary>
	/// <param name="index">
	/// The zero-based index at which value should be inserted.
	/// </param>
	/// <param name="value">
	/// The element to insert. The value can be null.
	/// </param>
	/// <exception cref="BaseArgumentOutOfRangeException">
	/// If index is negative.
	/// </exception>
	/// <exception cref="BaseArgumentOutOfRangeException">
	/// If index is exceeds count.
	/// </exception>
	/// <exception cref="NotSupportedException">
	/// If uniqness is required and the element is already in the collection.
	/// </exception>
	public virtual void Insert(int index, Measurement3D value) 
	{
		int count = this._data.Count;
		
		if (index < 0)
		{
			throw new BaseArgumentOutOfRangeException("index", index,
				"Argument cannot be negative.");
		}

		// Index may equal Count, which appends at the end.
		if (index > count)
		{
			throw new BaseArgumentOutOfRangeException("index", index, 
				"Argument cannot exceed Count.");
		}

		// Uniqueness is checked before any growth or shifting, so a rejected insert leaves the
		// list untouched.
		if (this._data.IsUnique)
			this.EnsureUniqueness(value);
		
		if (count == this._data.Items.Length)
			this._data.EnsureCapacity(count + 1);

		// Items from index onward move up by one slot to open a gap. The capacity check above
		// guarantees room for the last item moved.
		if (index < count)
		{
			// Rearrange elements after index.
			Array.Copy(this._data.Items, index, this._data.Items, 
				index + 1, count - index);
		}
		
		this._data.Items[index] = value;
		
		this._data.Count++;
	}

	void IList.Insert(int index, object value)
	{
		this.Insert(index, (Measurement3D)value);
	}
	#endregion

#region ReadOnly
		/// <summary>
		/// Returns read-only <see cref="Measurement3DList"/> wrapper for the specified 
		/// collection.
		/// </summary>
		/// <param name="collection">
		/// The collection.
		/// </param>
		/// <returns>
		/// Read-only wrapper.
		/// </returns>
		/// <exception cref="BaseArgumentNullException">
		/// If collection is null.
		/// </exception>
		public static Measurement3DList ReadOnly(Measurement3DList collection)
		{
			if (collection == null)
			{
				throw new BaseArgumentNullException("collection");
			}

			// The wrapper shares the same Data instance as the source list, so later changes made
			// through the source are visible through the read-only view. The view only blocks
			// modification through itself.
			return new ReadOnlyList(collection._data);
		}
		#endregion

#region Remove
		/// <summary>
		/// Removes the specified element from the <see cref="Measurement3DList"/>.
		/// When value is not found in the <see cref="Measurement3DList"/> no action
		/// is performed.
		/// </summary>
		/// <param name="value">
		/// The <see cref="Measurement3D"/> to remove from the <see 
		/// cref="Measurement3DList"/>. The value can be null.
		/// </param>
		public void Remove(Measurement3D value)
		{
			int index = IndexOf(value);
			
			if (index >= 0)
				RemoveAt(index);
		}
		
		void IList.Remove(object value)
		{
			this.Remove((Measurement3D)value);
		}
#endregion

#region RemoveAt
		/// <summary>
		/// Removes the element at the specified index of the <see cref="Measurement3DList"/>.
		/// </summary>
		/// <param name="index">
		/// The zero-based index of the element to remove.
		/// </param>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If index is negative.
		/// </exception>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If index is exceeds count.
		/// </exception>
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
		
			// Count is decremented first, so count now holds the index of the last live item. The
			// shift below moves count - index items down over the removed one.
			int count = --_data.Count;
			
			Measurement3D[] items = _data.Items;
			
			if (index < count)
			{
				// Rearrange elements after index.
				Array.Copy(items, index + 1, items, index, count - index);
			}
			
			// Releases references.
			items[count] = null;
		}
		#endregion

#region RemoveRange
		/// <summary>
		/// Removes specified range of elements in the <see cref="Measurement3DList"/>.
		/// </summary>
		/// <param name="index">
		/// The zero-based starting index of the range of elements to remove.
		/// </param>
		/// <param name="count">
		/// The number of elements to remove.
		/// </param>
		/// <exception cref="BaseArgumentOutOfRangeException">
		///If index is negative.
		/// </exception>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If count is negative.
		/// </exception>
		/// <exception cref="ArgumentException">
		/// If index and count do not denote a valid range of elements in the 
		///<see cref="Measurement3DList"/>.
		/// </exception>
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

			// index + count can overflow for very large arguments and pass this check. Within
			// normal ranges it keeps the removal inside the live items.
			if (index + count > _data.Count)
			{
				throw new ArgumentException("Arguments denote invalid " 
					+ "range of elements.");
			}

			if (count == 0)
				return;
			
			// Once Count has been reduced, it marks where the tail begins after the shift. For
			// example, Count 10, index 2, count 3: items 5..9 move to 2..6, then slots 7..9 are
			// cleared.
			this._data.Count -= count;
			
			if (index < this._data.Count)
			{
				// Rearrange elements after index.
				Array.Copy(this._data.Items, index + count, this._data.Items, 
					index, this._data.Count - index);
			}

			// Releases references.
			Array.Clear(this._data.Items, this._data.Count, count);
		}
		#endregion
			
#region Reverse
		/// <summary>
		/// Reverses the order of the elements in the entire <see cref="Measurement3DList"/>.
		/// </summary>
		public virtual void Reverse()
		{
			if (this._data.Count > 1)
				Array.Reverse(this._data.Items, 0, this._data.Count);
		}

		
		/// <summary>
		/// Reverses the order of the elements in the specified range of 
		/// the <see cref="Measurement3DList"/>.
		/// </summary>
		/// <param name="index">
		/// The zero-based starting index of the range to reverse.
		/// </param>
		/// <param name="count">
		/// The number of elements in the range to reverse.
		/// </param>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If index is negative.
		/// </exception>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If count is negative.
		/// </exception>
		/// <exception cref="ArgumentException">
		/// If index and count do not denote a valid range of elements in the 
		/// <see cref="Measurement3DList"/>.
		/// </exception>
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
				throw new ArgumentException("Arguments denote invalid " 
					+ "range of elements.");
			}
				
			// Ranges of fewer than two items are left as they are; the second condition follows
			// from the first once the range check has passed.
			if (count > 1 && _data.Count > 1)
				Array.Reverse(this._data.Items, index, count);
		}
#endregion
	
#region Sort
		/// <summary>
		/// Sorts the elements in entire <see cref="Measurement3DList"/> using
		/// the default comparer of <see cref="Measurement3D"/>.
		/// </summary>
		/// <exception cref="InvalidOperationException">
		/// If the elements cannot be compared.
		/// </exception>
		public virtual void Sort()
		{
			if (this._data.Count > 1)
			{
				// Sorting uses each element's IComparable implementation. Array.Sort wraps a
				// comparison failure in InvalidOperationException, for example when items do not
				// implement the interface.
				Array.Sort((Measurement3D[])this._data.Items, 0, this._data.Count);
			}
		}

		/// <summary>
		/// Sorts the elements in entire <see cref="Measurement3DList"/> using
		/// the specified <see cref="IComparer"/>.
		/// </summary>
		/// <param name="comparer">
		/// The <see cref="IComparer"/> implementation to use when comparing the 
		/// elements, or null to use default comparer.
		/// </param>
		/// <exception cref="InvalidOperationException">
		/// If comparer fails to perform the comparison.
		/// </exception>
		public virtual void Sort(IComparer comparer)
		{
			if (this._data.Count > 1)
				Array.Sort(this._data.Items, 0, this._data.Count, comparer);
		}

		/// <summary>
		/// Sorts the elements in the range of <see cref="Measurement3DList"/> using
		/// the specified <see cref="IComparer"/>.
		/// </summary>
		/// <remarks>
		/// This method performs an unstable sort; that is, if 
		/// two elements are equal, their order might not be preserved. 
		/// </remarks>
		/// <param name="index">
		/// The zero-based starting index of the range to sort.
		/// </param>
		/// <param name="count">
		/// The length of the range to sort.
		/// </param>
		/// <param name="comparer">
		/// The <see cref="IComparer"/> implementation to use when comparing the 
		/// elements, or null to use default comparer.
		/// </param>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If index is negative.
		/// </exception>
		/// <exception cref="BaseArgumentOutOfRangeException">
		/// If count is negative.
		/// </exception>
		/// <exception cref="ArgumentException">
		/// If index and count do not denote a valid range of elements.
		/// </exception>
		/// <exception cref="InvalidOperationException">
		/// If comparer fails to perform the comparison.
		/// </exception>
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
				throw new ArgumentException("Arguments denote invalid " 
					+ "range of elements.");
			}

			// Ranges of zero or one item are already sorted and skip the call.
			if (count > 1 && this._data.Count > 1)
				Array.Sort(this._data.Items, index, count, comparer);
		}
#endregion
		
#region ToArray
		/// <summary>
		/// Creates a one-dimensional array of <see cref="Measurement3D"/> objects 
		/// containing every element in <see cref="Measurement3DList"/>.
		/// </summary> 
		/// <returns>
		/// A new array.
		/// </returns>
		public Measurement3D[] ToArray()
		{
			// The returned array is exactly Count long and is independent of the internal buffer,
			// so changing it does not affect the list.
			Measurement3D[] arr = new Measurement3D[_data.Count];
			
			Array.Copy(this._data.Items, arr, this._data.Count);
			
			return arr;
		}
#endregion

#region TrimToSize
		/// <summary>
		/// Sets the capacity to the actual number of items in the <see 
		/// cref="Measurement3DList"/>.
		/// </summary>
		public virtual void TrimToSize()
		{
			// An empty list is trimmed to DefaultCapacity, not to zero, because SetCapacity treats
			// a capacity of zero as the default.
			_data.SetCapacity(_data.Count);
		}
#endregion

#region Author's methods

		/// <summary>
		/// Appends the first <paramref name="length"/> items of an array,
		/// checking them for duplicates when uniqueness is required.
		/// </summary>
		/// <param name="array">
		/// Array to be added.
		/// </param>
		/// <param name="length">
		/// Number of items in array.
		/// </param>
		/// <exception cref="NotSupportedException">
		/// If uniqueness is required and an item is already in the collection.
		/// </exception>
		private void AddRangeCore(Measurement3D[] array, int length)
		{
			// An empty source is a no-op, so it triggers no growth and no duplicate scan.
			if (length == 0)
				return;
				
			// Checks for duplicate elements.
			if (this._data.IsUnique)
			{
				// Each incoming item is checked against items already in the list and against
				// the incoming items before it. The whole check runs before any copying, so a
				// throw leaves the list unchanged.
				for (int i = 0; i < length; i++)
				{
					this.EnsureUniqueness(array[i]);
					if (Array.IndexOf(array, array[i], 0, i) >= 0)
						throw new NotSupportedException("Unique collections " 
							+ "cannot contain duplicate elements.");
				}
			}
				
			// Resizes if needed.
			if (_data.Count + length > _data.Items.Length)
				_data.EnsureCapacity(_data.Count + length);
			
			// Copies elements to internal array.
			Array.Copy(array, 0, _data.Items, _data.Count, length);
			
			this._data.Count += length;
		}

		/// <summary>
		/// Scans collection and checks for duplicate elements.
		/// </summary> 
		/// <exception cref="InvalidOperationException">
		/// If collection contains duplicate elements.
		/// </exception>
		private void EnsureUniqueness()
		{
			Measurement3D[] items = this._data.Items;

			// The loop runs from the end and stops before index 0, because the first element can
			// have no earlier duplicate. For each item, IndexOf gives the first occurrence; a
			// smaller index means an earlier copy exists. The cost is quadratic in Count.
			for (int i = _data.Count - 1; i > 0; i--)
			{
				// IndexOf matches null to null, so two null entries also count as duplicates here.
				if (this.IndexOf(items[i]) < i)
				{
					throw new InvalidOperationException("Collection cannot " 
						+ "contain duplicate elements.");
				}
			}
		}

		/// <summary>
		/// Scans collection and checks for duplicate elements.
		/// </summary>
		/// <param name="value">
		/// Value to check for.
		/// </param> 
		/// <exception cref="NotSupportedException">
		/// If <param name="value"/> is already in the collection.
		/// </exception>
		private void EnsureUniqueness(Measurement3D value)
		{
			// This check uses reference equality through IndexOf, so two distinct objects with
			// equal contents are both accepted. A second null is refused when one null is already
			// present.
			if (IndexOf(value) >= 0)
			{
				throw new NotSupportedException("Unique collections " 
					+ "cannot contain duplicate elements.");
			}
		}

		/// <summary>
		/// Scans collection and checks for duplicate elements. Index can 
		/// be negative in wich case it will not be checked.
		/// </summary>
		/// <param name="value">
		/// Value to check for.
		/// </param>
		/// <param name="index">
		/// Current position of <param name="value"/> in the collection.
		/// </param> 
		/// <exception cref="NotSupportedException">
		/// If <param name="value"/> is found at another position.
		/// </exception>
		private void EnsureUniqueness(Measurement3D value, int index)
		{
			int dupIndex = IndexOf(value);
			
			// The value may stay at its own index. Writing the same reference back into its own
			// slot passes, and writing it anywhere else throws. IndexOf returns only the first
			// match, which is sufficient because a unique list holds each reference at most once.
			if (dupIndex >= 0 && dupIndex != index)
			{
				throw new NotSupportedException("Unique collections " 
					+ "cannot contain duplicate elements.");
			}
		}
		#endregion

		#region Зачем это здесь?
		/// <summary>
		/// Implements enumeraror of <see cref="Measurement3DList"/>. 
		/// This class cannot be inherited.
		/// </summary>
 		[Serializable]
		private sealed class ListEnumerator: IMeasurement3DEnumerator, IEnumerator
		{
			/// <summary>
			/// Represents parent collection.
			/// </summary>
			private readonly Data _data;
			
			/// <summary>
			/// Represents internal collection version.
			/// </summary>
			private int _version;
			
			/// <summary>
			/// The current item index.
			/// </summary>
			private int _index;
				
			/// <summary>
			/// Instantiates new instance of <see cref="ListEnumerator"/>.
			/// </summary>
			internal ListEnumerator(Data data)
			{
				this._data = data;
				// The "version" is just the item count at creation, so only changes in Count
				// invalidate the enumerator; replacing an item through the indexer, sorting or
				// reversing leaves Count unchanged and enumeration continues over the altered
				// items.
				this._version = data.Count;
				this._index = -1;
			}

			/// <summary>
			/// Gets the element in the collection at the current position of 
			/// the enumerator.
			/// </summary>
			public Measurement3D Current
			{
				get
				{
					// Current checks against the live count rather than the snapshot, so it throws
					// before the first MoveNext, after the last one, and when items were removed
					// since the enumerator was created.
					if (_index < 0 || _index >= _data.Count)
					{
						throw new InvalidOperationException("Enumerator is "
							+ "not on a collection element.");
					}

					return _data.Items[_index];
				}
			}

			object IEnumerator.Current
			{
				get
				{
					return this.Current;
				}
			}

			/// <summary>
			/// Moves the enumerator to the next element of the collection.
			/// Raises <see cref="InvalidOperationException"/> if collection
			/// is modified during enumeration.
			/// </summary>
			/// <exception cref="InvalidOperationException">
			/// If collection is catually modified;
			/// </exception>
			public bool MoveNext()
			{
				// Comparing the snapshot with the live count detects Add, Insert, Remove,
				// RemoveRange and Clear, since each changes Count. An Add followed by a Remove
				// restores the count and is therefore not detected.
				if (_version != _data.Count)
				{
					throw new InvalidOperationException("Enumerator invalidated " 
						+ "by modification to collection.");
				}
				
				// Iteration stops at the snapshot count, not the live count. This is consistent
				// because MoveNext has already thrown when the two differ.
				return ++_index < _version;
			}

			/// <summary>
			/// Resets the enumerator to the initial state.
			/// </summary>
			public void Reset()
			{
				_version = _data.Count;
				_index = -1;
			}
		}
		#endregion
		
		#region Зачем это здесь?
		/// <summary>
		/// Implements read-only wrapper of original
		/// <see cref="Measurement3DList"/> object.
		/// </summary>
			private sealed class ReadOnlyList: Measurement3DList
		{
			/// <summary>
			/// Initializes new instance of ReadOnlyList.
			/// </summary>
			/// <param name="data">
			/// Internal data collection (aka shared state).
			/// </param>
			public ReadOnlyList(Data data): base(data)
			{
			}
						
		#region СВОЙСТВА
			/// <summary>
			/// Setting always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override int Capacity
			{
				get
				{
					return base.Capacity;
				}
				set
				{
					// The read-only view overrides every modifying member. The IList members route
					// through these virtual methods, so they throw as well.
					throw new NotSupportedException("Read-only collections " 
						+ "cannot be modified.");
				}
			}

			/// <summary>
			/// Always returns <b>true</b>.
			/// </summary>
			public override bool IsFixedSize
			{
				get
				{
					return true;
				}
			}

			/// <summary>
			/// Always returns <b>true</b>.
			/// </summary>
			public override bool IsReadOnly
			{
				get
				{
					return true;
				}
			}

			/// <summary>
			/// Setting always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override bool IsUnique
			{
				get
				{
					return base.IsUnique;
				}
				set
				{
					throw new NotSupportedException("Read-only collections " 
						+ "cannot be modified.");
				}
			}
		#endregion
			
		#region МЕТОДЫ

			#region Индексатор
			/// <summary>
			/// Gets the element at the specified index.
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override Measurement3D this[int index]
			{
				get
				{
					return base[index];
				}
				set
				{
					throw new NotSupportedException("Read-only collections "
						+ "cannot be modified.");
				}
			}			
			#endregion

			#region Add
			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override int Add(Measurement3D value)
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}
			#endregion

			#region AddRange
			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void AddRange(Measurement3DList collection)
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}

			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void AddRange(Measurement3D[] array)
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}
			#endregion
			
			#region Clear
			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void Clear()
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}
			#endregion

			#region Clone
			/// <summary>
			/// Creates shallow copy of the <see cref="Measurement3DList" />. When
			/// you change it read-only collection will not be altered.
			/// </summary>
			/// <returns>
			/// A shallow copy of the <see cref="Measurement3DList" />.
			/// </returns>
			public override object Clone()
			{
				// The base Clone copies into a fresh Data instance. The wrapper returned here is
				// therefore detached from the original list, unlike the view produced by ReadOnly.
				Measurement3DList list = (Measurement3DList)base.Clone();
					
				// Wrapping the clone's storage keeps the copy read-only as well. The intermediate
				// writable list is discarded, so nothing else holds this Data instance.
				return new ReadOnlyList(list._data);
			}
		#endregion

		#region Insert
			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void Insert(int index, Measurement3D value) 
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified."); 
			}
			#endregion

			#region RemoveAt
			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void RemoveAt(int index)
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}
			#endregion

			#region RemoveRange
			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void RemoveRange(int index, int count)
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}
			#endregion
				
			#region Reverse
			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void Reverse()
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}

			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void Reverse(int index, int count)
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}
			#endregion

			#region Sort
			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void Sort()
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}

			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void Sort(IComparer comparer)
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}

			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>
			public override void Sort(int index, int count, IComparer comparer)
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}
			#endregion

			#region TrimToSize
			/// <summary>
			/// Always raises <see cref="NotSupportedException"/>. 
			/// </summary>
			/// <exception cref="NotSupportedException">
			/// On attempt to modify read-only collection.
			/// </exception>  
			public override void TrimToSize()
			{
				throw new NotSupportedException("Read-only collections " 
					+ "cannot be modified.");
			}
		#endregion
		#endregion
		}
		#endregion
    #endregion
	}
}
