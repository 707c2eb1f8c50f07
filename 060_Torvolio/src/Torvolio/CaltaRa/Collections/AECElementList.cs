using System;
using System.Collections;

using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements;


namespace Torvolio.CaltaRa.Collections
{
	/// <summary>
	/// Specialized list of AEC elements.
	/// </summary>
	[Serializable()]
	public class AECElementList : Torvolio.CaltaRa.Collections.IAECElementList, IList, ICollection, IEnumerable, ICloneable
	{
		#region Private Data Class

		[Serializable()]
		[NineRays.Obfuscator.NotObfuscateAttribute]
		private sealed class Data
		{
			public const int DefaultCapacity = 16;
			[NineRays.Obfuscator.NotObfuscateAttribute]
			public Torvolio.CaltaRa.Elements.IAECElement[] Items;
			[NineRays.Obfuscator.NotObfuscateAttribute]
			public int Count;
			[NineRays.Obfuscator.NotObfuscateAttribute]
			public bool IsUnique;

			/// <summary>
			/// Validates a CopyTo destination. The order matters: null, then rank, then the empty
			/// shortcut, then index and size.
			/// </summary>
			public void CheckTargetArray(Array array, int arrayIndex)
			{
				if (array == null)
					throw new BaseArgumentNullException("array");
				if (array.Rank > 1)
					throw new ArgumentException(
						"Argument cannot be multidimensional.", "array");
				// An empty collection copied at index 0 is accepted even into a zero-length array.
				// The length checks below would otherwise reject arrayIndex 0 when array.Length is
				// 0.
				if (arrayIndex == 0 && Count == 0)
					return;
				if (arrayIndex < 0)
					throw new BaseArgumentOutOfRangeException("arrayIndex", arrayIndex,
						"Argument cannot be negative.");
				if (arrayIndex >= array.Length)
					throw new ArgumentException(
						"Argument must be less than array length.", "arrayIndex");
				// The destination must hold Count items from arrayIndex onward. For example, Count
				// 5 into a 10-slot array works only for arrayIndex <= 5.
				if (Count > array.Length - arrayIndex)
					throw new ArgumentException(
						"Argument section must be large enough for collection.", "array");
			}

			public void EnsureCapacity(int minimum)
			{
				// Growth doubles the current length, or starts at DefaultCapacity for a
				// zero-length array. If doubling is still not enough, the exact minimum is used.
				// For example, length 16 needing 40 gives max(32, 40) = 40.
				int temp = (Items.Length == 0 ? Data.DefaultCapacity :
					Items.Length*2);
				if (temp < minimum)
					temp = minimum;
				SetCapacity(temp);
			}

			public void SetCapacity(int capacity)
			{
				if (capacity == Items.Length)
					return;

				// A requested capacity of 0 never produces an empty backing array; it allocates
				// DefaultCapacity slots instead. For example, TrimToSize on an empty list leaves
				// Capacity at 16, not 0.
				if (capacity == 0)
				{
					Items = new Torvolio.CaltaRa.Elements.IAECElement[Data.DefaultCapacity];
					return;
				}

				Torvolio.CaltaRa.Elements.IAECElement[] temp = new Torvolio.CaltaRa.Elements.IAECElement[capacity];
				// Only the first Count slots are copied. Callers must never pass a capacity below
				// Count, or this copy would overrun the new array. The Capacity setter checks this
				// and TrimToSize passes Count itself.
				Array.Copy(Items, temp, Count);
				Items = temp;
			}
		}

		#endregion

		#region Private Constructor

		[NineRays.Obfuscator.NotObfuscateAttribute]
		private readonly Data _data;

		private AECElementList(Data data)
		{
			_data = data;
		}

		#endregion

		#region Public Constructors

		/// <summary>
		/// Initializes a new instance of the
		/// <see cref="Torvolio.CaltaRa.Collections.AECElementList"/> class that is empty
		/// and has the default initial capacity.
		/// </summary>
		public AECElementList()
		{
			_data = new Data();
			_data.Items = new IAECElement[Data.DefaultCapacity];
		}

		/// <summary>
		/// Initializes a new instance of the
		/// <see cref="Torvolio.CaltaRa.Collections.AECElementList"/> class that is empty
		/// and has the specified initial capacity.
		/// </summary>
		/// 
		/// <param name="capacity">
		/// The initial capacity of the collection.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentOutOfRangeException">
		/// <paramref name="capacity"/> is negative.
		/// </exception>
		public AECElementList(int capacity)
		{
			// Zero is accepted and creates an empty backing array, which grows to DefaultCapacity
			// on the first Add.
			if (capacity < 0)
				throw new BaseArgumentOutOfRangeException("capacity", capacity,
					"Argument cannot be negative.");

			_data = new Data();
			_data.Items = new IAECElement[capacity];
		}

		/// <summary>
		/// Initializes a new instance of the
		/// <see cref="Torvolio.CaltaRa.Collections.AECElementList"/> class that contains
		/// elements copied from the specified collection and has the same initial
		/// capacity as the number of elements copied.
		/// </summary>
		/// 
		/// <param name="collection">
		/// The collection whose elements are copied to the new collection.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentNullException">
		/// <paramref name="collection"/> is a null reference.
		/// </exception>
		public AECElementList(AECElementList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException("collection");

			_data = new Data();
			// The backing array is sized exactly to the source Count and may have length 0. That
			// is allowed because EnsureCapacity starts from DefaultCapacity when the length is 0.
			_data.Items = new IAECElement[collection.Count];
			// The source's backing array is passed with its Count, so only the live slots are
			// copied and any spare capacity is ignored.
			AddRange(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Initializes a new instance of the
		/// <see cref="Torvolio.CaltaRa.Collections.AECElementList"/> class that contains
		/// elements copied from the specified array and has the same initial
		/// capacity as the number of elements copied.
		/// </summary>
		/// 
		/// <param name="array">
		/// The array whose elements are copied to the new collection.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentNullException">
		/// <paramref name="array"/> is a null reference.
		/// </exception>
		public AECElementList(Torvolio.CaltaRa.Elements.IAECElement[] array)
		{
			if (array == null)
				throw new BaseArgumentNullException("array");

			_data = new Data();
			_data.Items = new Torvolio.CaltaRa.Elements.IAECElement[array.Length];
			AddRange(array, array.Length);
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets the number of elements the collection can contain.
		/// </summary>
		/// 
		/// <value>
		/// The number of elements the collection can contain.
		/// </value>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentOutOfRangeException">
		/// <b>Capacity</b> is set to a value that is less than <see cref="Count"/>.
		/// </exception>
		public virtual int Capacity
		{
			get {return _data.Items.Length;}
			set
			{
				// A capacity below Count would drop live elements, so it is rejected. A value
				// equal to Count is allowed, as in TrimToSize.
				if (value < _data.Count)
					throw new BaseArgumentOutOfRangeException("Capacity", value,
						"Value cannot be less than Count.");
				_data.SetCapacity(value);
			}
		}

		/// <summary>
		/// Gets the number of elements currently contained in the collection.
		/// </summary>
		/// 
		/// <value>
		/// The number of elements in the collection.
		/// </value>
		public int Count
		{
			get {return _data.Count;}
		}

		/// <summary>
		/// Gets a value indicating whether the collection has a fixed size.
		/// </summary>
		/// 
		/// <value>
		/// This implementation always returns false.
		/// </value>
		public virtual bool IsFixedSize
		{
			get {return false;}
		}

		/// <summary>
		/// Gets a value indicating whether the collection is read-only.
		/// </summary>
		/// 
		/// <value>
		/// This implementation always returns false.
		/// </value>
		public virtual bool IsReadOnly
		{
			get {return false;}
		}

		/// <summary>
		/// Gets a value indicating whether access to the collection is synchronized
		/// (thread safe).
		/// </summary>
		/// 
		/// <value>
		/// This implementation always returns false.
		/// </value>
		public bool IsSynchronized
		{
			get {return false;}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the collection only allows
		/// unique elements.
		/// </summary>
		/// 
		/// <value>
		/// True if the collection only allows unique elements, otherwise false.
		/// </value>
		/// 
		/// <exception cref="System.InvalidOperationException">
		/// The collection contains duplicate elements.
		/// </exception>
		/// 
		/// <remarks>
		/// By default the collection's <see cref="IsUnique"/> property is false.
		/// </remarks>
		public virtual bool IsUnique
		{
			get {return _data.IsUnique;}
			set
			{
				if (value == _data.IsUnique)
					return;
				
				// Switching uniqueness on validates the current contents first and throws
				// InvalidOperationException if duplicates exist. Switching it off needs no check.
				if (value) EnsureUniquePrecondition();
				_data.IsUnique = value;
			}
		}

		/// <summary>
		/// Gets or sets the element at the specified index.
		/// </summary>
		/// 
		/// <value>
		/// The AEC element at the specified index.
		/// </value>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentOutOfRangeException">
		/// <b>Index</b> is negative or greater than or equal to <see cref="Count"/>.
		/// </exception>
		/// 
		/// <exception cref="System.NotSupportedException">
		/// <see cref="IsUnique"/> is set true and <b>value</b> already exists at
		/// a different index.
		/// </exception>
		public virtual Torvolio.CaltaRa.Elements.IAECElement this[int index]
		{
			[System.Diagnostics.DebuggerStepThrough()]
			get
			{
				if (index < 0)
					throw new BaseArgumentOutOfRangeException("index", index,
						"Argument cannot be negative.");
				if (index >= _data.Count)
					throw new BaseArgumentOutOfRangeException("index", index,
						"Argument must be less than Count.");
				return _data.Items[index];
			}
			[System.Diagnostics.DebuggerStepThrough()]
			set
			{
				if (index < 0)
					throw new BaseArgumentOutOfRangeException("index", index,
						"Argument cannot be negative.");
				if (index >= _data.Count)
					throw new BaseArgumentOutOfRangeException("index", index,
						"Argument must be less than Count.");

				// The uniqueness check runs after the range checks, so a bad index is reported
				// before any duplicate.
				if (_data.IsUnique)
					EnsureUniquePrecondition(value, index);

				_data.Items[index] = value;
			}
		}
		object IList.this[int index]
		{
			[System.Diagnostics.DebuggerStepThrough()]
			get {return this[index];}
			[System.Diagnostics.DebuggerStepThrough()]
			set {this[index] = (Torvolio.CaltaRa.Elements.IAECElement)value;}
		}

		/// <summary>
		/// Gets an object that can be used to synchronize access to the collection.
		/// </summary>
		/// 
		/// <value>
		/// The AEC element list data.
		/// </value>
		public object SyncRoot
		{
			// The shared Data object is returned as the lock. A read-only wrapper shares the same
			// Data, so both lock on the same object.
			get {return _data;}
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Adds an object to the end of the collection.
		/// </summary>
		/// 
		/// <param name="value">
		/// The AEC element to be added to the end of the collection.
		/// </param>
		/// 
		/// <returns>
		/// The collection index at which the <b>value</b> has been added.
		/// </returns>
		/// 
		/// <exception cref="System.NotSupportedException">
		/// <see cref="IsUnique"/> is set true and <b>value</b> already exists in
		/// the collection.
		/// </exception>
		public virtual int Add(Torvolio.CaltaRa.Elements.IAECElement value)
		{
			if (_data.IsUnique)
				EnsureUniquePrecondition(value);
			
			int temp = _data.Count;
			// Growth happens only when the array is completely full. The new slot is written
			// before Count is incremented, so Count never covers an unwritten slot.
			if (temp == _data.Items.Length)
				_data.EnsureCapacity(temp+1);
			_data.Items[temp] = value;
			
			// The post-increment returns the index just written, which is the old Count.
			return _data.Count++;
		}
		int IList.Add(object value)
		{return Add((Torvolio.CaltaRa.Elements.IAECElement)value);}

		/// <summary>
		/// Adds the elements of another <see cref="Torvolio.CaltaRa.Collections.AECElementList"/>
		/// to the end of the collection.
		/// </summary>
		/// 
		/// <param name="collection">
		/// The collection whose elements should be added to the end of this list.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentNullException">
		/// <paramref name="collection"/> is a null reference.
		/// </exception>
		/// 
		/// <exception cref="System.NotSupportedException">
		/// <see cref="IsUnique"/> is set true and one or more of the elements of
		/// <paramref name="collection"/> already exists in the collection.
		/// </exception>
		public virtual void AddRange(Torvolio.CaltaRa.Collections.AECElementList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException("collection");
			AddRange(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Adds the elements of an array to the end of the collection.
		/// </summary>
		/// 
		/// <param name="array">
		/// The array whose elements should be added to the end of this collection.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentNullException">
		/// <paramref name="array"/> is a null reference.
		/// </exception>
		/// 
		/// <exception cref="System.NotSupportedException">
		/// <see cref="IsUnique"/> is set true and one or more of the elements of
		/// <paramref name="array"/> already exists in the collection.
		/// </exception>
		public virtual void AddRange(Torvolio.CaltaRa.Elements.IAECElement[] array)
		{
			if (array == null)
				throw new BaseArgumentNullException("array");
			AddRange(array, array.Length);
		}

		/// <summary>
		/// Searches the entire collection for an element using the specified
		/// comparer and returns the zero-based index of the element.
		/// </summary>
		/// 
		/// <param name="value">
		/// The element to search for.
		/// </param>
		/// 
		/// <param name="comparer">
		/// The comparer implementation to use when comparing elements, or a null
		/// reference to use the default comparer Default.
		/// </param>
		/// 
		/// <returns>
		/// The zero-based index of most matching element in the collection,
		/// </returns>
		/// 
		/// <remarks>
		/// The collection must be already sorted in increasing order according to
		/// the same comparer implementation; otherwise, the result is incorrect.
		/// 
		/// <para>
		/// Comparing <b>null</b> with any element is allowed and does not generate
		/// an exception.When sorting, <b>null</b> is considered to be less than
		/// any other element.
		/// </para>
		/// </remarks>
		/// 
		/// <see cref="System.Array.BinarySearch(Array, object, IComparer)"/>
		public int BinarySearch(Torvolio.CaltaRa.Elements.IAECElement value, IComparer comparer)
		{return Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);}

		/// <summary>
		/// Searches a range of elements in the collection for an element using the
		/// specified comparer and returns the zero-based index of matching element
		/// if found.
		/// </summary>
		/// 
		/// <param name="index">
		/// The zero-based starting index of the range to search.
		/// </param>
		/// 
		/// <param name="count">
		/// The length of the range to search.
		/// </param>
		/// 
		/// <param name="value">
		/// The element to search for.
		/// </param>
		/// 
		/// <param name="comparer">
		/// The comparer implementation to use when comparing elements, or a null
		/// reference to use the default comparer Default.
		/// </param>
		/// 
		/// <returns>
		/// The zero-based index of the most matching element in the collection,
		/// </returns>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentOutOfRangeException">
		/// <b>index</b> or <b>count</b> is less than zero.
		/// </exception>
		/// 
		/// <exception cref="System.ArgumentException">
		/// <b>index</b> and <b>count</b> do not denote a valid range of elements.
		/// </exception>
		/// 
		/// <remarks>
		/// The collection must be already sorted in increasing order according to
		/// the same comparer implementation; otherwise, the result is incorrect.
		/// 
		/// <para>
		/// Comparing <b>null</b> with any element is allowed and does not generate
		/// an exception.When sorting, <b>null</b> is considered to be less than
		/// any other element.
		/// </para>
		/// </remarks>
		/// 
		/// <see cref="System.Array.BinarySearch(Array, int, int, object, IComparer)"/>
		public int BinarySearch(int index, int count, Torvolio.CaltaRa.Elements.IAECElement value,
			IComparer comparer)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException("count", count,
					"Argument cannot be negative.");
			// index+count is checked against Count, not the array length, so spare capacity is
			// never searched.
			if (index+count > _data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");
			// Array.BinarySearch returns a negative value when the item is not found. The bitwise
			// complement of that value is the insertion point.
			return Array.BinarySearch(_data.Items, index, count, value, comparer);
		}

		/// <summary>
		/// Removes all elements from the collection.
		/// </summary>
		public virtual void Clear()
		{
			if (_data.Count == 0)
				return;

			// Only the live slots are cleared, and capacity is kept. Released references become
			// collectable while the array is reused.
			Array.Clear(_data.Items, 0, _data.Count);
			_data.Count = 0;
		}

		/// <summary>
		/// Creates a shallow copy of the collection.
		/// </summary>
		/// 
		/// <returns>
		/// This new <see cref="Torvolio.CaltaRa.Collections.AECElementList"/> with a
		/// shallow copy of the collection data.
		/// </returns>
		public virtual object Clone()
		{
			// The clone's array is sized to Count, so spare capacity is not carried over. When
			// Count is 0, EnsureCapacity grows it from DefaultCapacity on the first Add.
			Torvolio.CaltaRa.Collections.AECElementList clone
				= new Torvolio.CaltaRa.Collections.AECElementList(_data.Count);
			Array.Copy(_data.Items, 0, clone._data.Items, 0, _data.Count);
			clone._data.Count = _data.Count;
			// Uniqueness is copied directly without revalidation. The source already satisfies it,
			// and the contents are identical.
			clone._data.IsUnique = _data.IsUnique;
			return clone;
		}

		/// <summary>
		/// Determines whether the collection contains a specific element.
		/// </summary>
		/// 
		/// <param name="value">
		/// The AEC element to locate in the collection.
		/// </param>
		/// 
		/// <returns>
		/// True if <b>value</b> is found in the collection, otherwise false.
		/// </returns>
		public bool Contains(Torvolio.CaltaRa.Elements.IAECElement value)
		{return (IndexOf(value) >= 0);}
		bool IList.Contains(object value)
		{return Contains((Torvolio.CaltaRa.Elements.IAECElement)value);}

		/// <summary>
		/// Copies all elements of the collection to a specified one-dimensional
		/// array.
		/// </summary>
		/// 
		/// <param name="array">
		/// The one-dimensional array that is the destination of the copied elements.
		/// The array must have zero-based indexing.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentNullException">
		/// <paramref name="array"/> is a null reference.
		/// </exception>
		/// 
		/// <exception cref="System.ArgumentException">
		/// <paramref name="array"/> is multidimensional.
		/// </exception>
		public void CopyTo(Torvolio.CaltaRa.Elements.IAECElement[] array)
		{((ICollection)this).CopyTo(array, 0);}

		/// <summary>
		/// Copies the collection elements or a portion of them to a specified
		/// one-dimensional array, starting at a specified index within the array.
		/// </summary>
		/// 
		/// <param name="array">
		/// The one-dimensional array that is the destination of the copied elements.
		/// The array must have zero-based indexing.
		/// </param>
		/// 
		/// <param name="arrayIndex">
		/// The zero-based index in the array at which copying should begin.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentNullException">
		/// <paramref name="array"/> is a null reference.
		/// </exception>
		/// 
		/// <exception cref="System.ArgumentException">
		/// <paramref name="array"/> is multidimensional.
		/// </exception>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentOutOfRangeException">
		/// <b>arrayIndex</b> is negative or greater than or equal to the length of
		/// the <b>array</b>.
		/// </exception>
		/// 
		/// <exception cref="System.ArgumentException">
		/// <b>array</b> is too small to fit the entire collection at
		/// <b>arrayIndex</b>.
		/// </exception>
		public void CopyTo(Torvolio.CaltaRa.Elements.IAECElement[] array, int arrayIndex)
		{((ICollection)this).CopyTo(array, arrayIndex);}
		void ICollection.CopyTo(Array array, int arrayIndex)
		{
			_data.CheckTargetArray(array, arrayIndex);
			// Only Count elements are copied, starting at source index 0, regardless of spare
			// capacity.
			Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
		}

		/// <summary>
		/// Returns an enumerator that can iterate through the collection.  The
		/// enumerator can be safely used concurrently with reads from the
		/// collection, however any modification to the collection will invalidate
		/// the enumerator, and cause <see cref="System.InvalidOperationException"/>
		/// to be thrown on any subsequent enumerator operation.
		/// </summary>
		/// 
		/// <returns>
		/// An <see cref="Torvolio.CaltaRa.Collections.IAECElementEnumerator"/> for the
		/// collection.
		/// </returns>
		public Torvolio.CaltaRa.Collections.IAECElementEnumerator GetEnumerator()
		{return new Enumerator(_data);}
		/// <summary>
		/// The cast relies on Enumerator also implementing IEnumerator through
		/// IAECElementEnumerator.
		/// </summary>
		IEnumerator IEnumerable.GetEnumerator()
		{return (IEnumerator)GetEnumerator();}

		/// <summary>
		/// Searches for the specified object and returns the zero-based index
		/// of the first occurrence within the collection.
		/// </summary>
		/// 
		/// <param name="value">
		/// The AEC element to locate in the collection.
		/// </param>
		/// 
		/// <returns>
		/// The zero-based index of the first occurrence of <b>value</b> within the
		/// collection, if found; otherwise, -1.
		/// </returns>
		public int IndexOf(Torvolio.CaltaRa.Elements.IAECElement value)
		{
			int temp = _data.Count;
			Torvolio.CaltaRa.Elements.IAECElement[] items = _data.Items;

			// Null gets its own loop so that null slots can be searched for explicitly. Equality
			// here is reference identity through ==, not Equals.
			if (value == null)
			{
				for (int count=0; count<temp; count++)
					if (items[count] == null)
						return count;
			}
			else
			{
				for (int count=0; count<temp; count++)
					if (value == items[count])
						return count;
			}

			return -1;
		}
		int IList.IndexOf(object value)
		{return IndexOf((Torvolio.CaltaRa.Elements.IAECElement)value);}

		/// <summary>
		/// Inserts the specified AEC element into the collection at the
		/// specified index.
		/// </summary>
		/// 
		/// <param name="index">
		/// The zero-based index at which <b>value</b> should be inserted.
		/// </param>
		/// 
		/// <param name="value">
		/// The AEC element to insert into the collection.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentOutOfRangeException">
		/// <b>Index</b> is negative or greater than <see cref="Count"/>.
		/// </exception>
		/// 
		/// <exception cref="System.NotSupportedException">
		/// <see cref="IsUnique"/> is set true and <b>value</b> already exists in
		/// the collection.
		/// </exception>
		public virtual void Insert(int index, Torvolio.CaltaRa.Elements.IAECElement value)
		{
			int temp = _data.Count;

			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			if (index > temp)
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot exceed Count.");
			// The duplicate check runs before any growth or shifting, so a rejected insert leaves
			// the list unchanged.
			if (_data.IsUnique)
				EnsureUniquePrecondition(value);

			if (temp == _data.Items.Length)
				_data.EnsureCapacity(temp+1);
			// Elements from index to Count-1 move up by one slot. Inserting at Count (the end)
			// needs no shift.
			if (index < temp)
				Array.Copy(_data.Items, index, _data.Items, index+1, temp-index);

			_data.Items[index] = value;
			_data.Count++;
		}
		void IList.Insert(int index, object value)
		{Insert(index, (Torvolio.CaltaRa.Elements.IAECElement)value);}

		/// <summary>
		/// Returns a read-only AEC element list wrapper structure with the
		/// specified items.  Any attempts to modify the returned list will throw
		/// <see cref="System.NotSupportedException"/>, but changes to the original
		/// list will still work.
		/// </summary>
		/// 
		/// <param name="collection">
		/// The AEC element collection to create a <b>ReadOnly</b> version of.
		/// </param>
		/// 
		/// <returns>
		/// The AEC element list as a <b>ReadOnly</b> version.
		/// </returns>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentNullException">
		/// <b>Collection</b> is a null reference.
		/// </exception>
		/// 
		/// <remarks>
		/// The returned list is of the same underlying type, so methods that create
		/// new structures will not preserve the read-only-ness.  This wrapper is
		/// implemented as an inner class, so any changes to the real list will be
		/// immediately reflected in the wrapper.
		/// </remarks>
		public static Torvolio.CaltaRa.Collections.AECElementList ReadOnly
			(Torvolio.CaltaRa.Collections.AECElementList collection)
		{
			if (collection == null)
				throw new BaseArgumentNullException("collection");
			// The wrapper shares this list's Data instance, so later changes to the source,
			// including growth, are visible through it.
			return new ReadOnlyList(collection._data);
		}

		/// <summary>
		/// Removes the first occurrence of a specific AEC element from the
		/// collection.
		/// </summary>
		/// 
		/// <param name="value">
		/// The AEC element to remove from the collection.
		/// </param>
		public void Remove(Torvolio.CaltaRa.Elements.IAECElement value)
		{
			int index = IndexOf(value);
			if (index >= 0)
				RemoveAt(index);
		}
		void IList.Remove(object value)
		{Remove((Torvolio.CaltaRa.Elements.IAECElement)value);}

		/// <summary>
		/// Removes the collection element at the specified index.
		/// </summary>
		/// 
		/// <param name="index">
		/// The zero-based index of the collection element to remove.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentOutOfRangeException">
		/// <b>index</b> is negative or greater than or equal to <see cref="Count"/>.
		/// </exception>
		public virtual void RemoveAt(int index)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			if (index >= _data.Count)
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument must be less than Count.");

			int temp;
			Torvolio.CaltaRa.Elements.IAECElement[] items;
			// Count is decremented first, so temp is the index of the last live slot. It is both
			// the upper bound of the shift and the slot to clear.
			temp = (--_data.Count);
			items = _data.Items;
			if (index < temp)
				Array.Copy(items, index+1, items, index, temp-index);
			// The vacated tail slot is nulled so that the backing array holds no reference to a
			// removed element.
			items[temp] = null;
		}

		/// <summary>
		/// Removes a range of elements from the collection.
		/// </summary>
		/// 
		/// <param name="index">
		/// The zero-based starting index of the range of elements to remove.
		/// </param>
		/// 
		/// <param name="count">
		/// The number of elements to remove.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentOutOfRangeException">
		/// <b>index</b> or <b>count</b> is less than zero.
		/// </exception>
		/// 
		/// <exception cref="System.ArgumentException">
		/// <b>index</b> and <b>count</b> do not denote a valid range of elements.
		/// </exception>
		public virtual void RemoveRange(int index, int count)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException("count", count,
					"Argument cannot be negative.");
			if (index+count > _data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");

			if (count == 0)
				return;

			// After the shrink, Count is the new length. Elements after the removed range are
			// shifted down onto index. For example, Count 10 with index 2 and count 3 gives new
			// Count 7, and slots 5–9 move to 2–6.
			_data.Count -= count;
			if (index < _data.Count)
				Array.Copy(_data.Items, index+count, _data.Items, index, _data.Count-index);
			// This clears the count slots past the new Count, which are now stale duplicates of
			// the shifted tail.
			Array.Clear(_data.Items, _data.Count, count);
		}

		/// <summary>
		/// Reverses the order of the elements in the entire collection.
		/// </summary>
		public virtual void Reverse()
		{
			// Reversing zero or one element is a no-op, so the call is skipped.
			if (_data.Count > 1)
				Array.Reverse(_data.Items, 0, _data.Count);
		}

		/// <summary>
		/// Reverses the order of the elements in the specified range.
		/// </summary>
		/// 
		/// <param name="index">
		/// The zero-based starting index of the range to reverse.
		/// </param>
		/// 
		/// <param name="count">
		/// The number of elements in the range to reverse.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentOutOfRangeException">
		/// <b>index</b> or <b>count</b> is less than zero.
		/// </exception>
		/// 
		/// <exception cref="System.ArgumentException">
		/// <b>index</b> and <b>count</b> do not denote a valid range of elements.
		/// </exception>
		public virtual void Reverse(int index, int count)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException("count", count,
					"Argument cannot be negative.");
			if (index+count > _data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");

			// A range of one or zero elements is already in order and is skipped. The range itself
			// was validated above.
			if (count > 1 && _data.Count > 1)
				Array.Reverse(_data.Items, index, count);
		}

		/// <summary>
		/// Sorts the elements in the collection using the manages default
		/// <b>Comparer</b> for elements.
		/// </summary>
		/// 
		/// <exception cref="System.InvalidOperationException">
		/// The default <b>Comparer</b> cannot find implementation of
		/// <b>IComparable</b> for one or more collection elements.
		/// </exception>
		/// 
		/// <remarks>
		/// Comparing <b>null</b> with any element is allowed and does not generate
		/// an exception.When sorting, <b>null</b> is considered to be less than
		/// any other element.
		/// </remarks>
		public virtual void Sort()
		{
			if (_data.Count <= 1)
				return;
			// The generic overload uses Comparer<IAECElement>.Default. A null list slot sorts
			// before every non-null element.
			Array.Sort<Torvolio.CaltaRa.Elements.IAECElement>(_data.Items, 0, _data.Count);
		}

		/// <summary>
		/// Sorts the elements in the entire collection using the specified comparer
		/// implementation.
		/// </summary>
		/// 
		/// <param name="comparer">
		/// The comparer implementation to use when comparing elements, or a null
		/// reference to use the default comparer Default which uses the
		/// <b>IComparable</b> implementation available for the elements type.
		/// </param>
		/// 
		/// <exception cref="System.InvalidOperationException">
		/// One of the collection elements does not implement the
		/// <b>IComparable</b> interface.
		/// </exception>
		/// 
		/// <remarks>
		/// Comparing <b>null</b> with any element is allowed and does not generate
		/// an exception.When sorting, <b>null</b> is considered to be less than
		/// any other element.
		/// </remarks>
		public virtual void Sort(IComparer comparer)
		{
			if (_data.Count <= 1)
				return;
			Array.Sort(_data.Items, 0, _data.Count, comparer);
		}

		/// <summary>
		/// Sorts the elements in a range of elements in the collection using the
		/// specified comparer implementation.
		/// </summary>
		/// 
		/// <param name="index">
		/// The zero-based starting index of the range to sort.
		/// </param>
		/// 
		/// <param name="count">
		/// The length of the range to sort.
		/// </param>
		/// 
		/// <param name="comparer">
		/// The comparer implementation to use when comparing elements, or a null
		/// reference to use the default comparer Default which uses the
		/// <b>IComparable</b> implementation available for the elements type.
		/// </param>
		/// 
		/// <exception cref="Torvolio.CyUtil.BaseArgumentOutOfRangeException">
		/// <b>index</b> or <b>count</b> is less than zero.
		/// </exception>
		/// 
		/// <exception cref="System.ArgumentException">
		/// <b>index</b> and <b>count</b> do not denote a valid range of elements;
		/// or the implementation of <b>comparer</b> causes an error.
		/// </exception>
		/// 
		/// <exception cref="System.InvalidOperationException">
		/// <b>comparer</b> is a null reference and one of the collection elements
		/// does not implement the <b>IComparable</b> interface.
		/// </exception>
		/// 
		/// <remarks>
		/// Comparing <b>null</b> with any element is allowed and does not generate
		/// an exception.When sorting, <b>null</b> is considered to be less than
		/// any other element.
		/// </remarks>
		public virtual void Sort(int index, int count, IComparer comparer)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index,
					"Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException("count", count,
					"Argument cannot be negative.");
			if (index+count > _data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");

			// Sorting is skipped for ranges shorter than two elements, after argument validation
			// so that bad arguments still throw.
			if (count > 1 && _data.Count > 1)
				Array.Sort(_data.Items, index, count, comparer);
		}

		/// <summary>
		/// Copies the elements of the collection to a new array.
		/// </summary>
		/// 
		/// <returns>
		/// An array containing copies of the collection elements.
		/// </returns>
		public Torvolio.CaltaRa.Elements.IAECElement[] ToArray()
		{
			// The result array is exactly Count long and is independent of the backing array. It
			// is a shallow copy, so the element objects are shared.
			Torvolio.CaltaRa.Elements.IAECElement[] items = new Torvolio.CaltaRa.Elements.IAECElement[_data.Count];
			Array.Copy(_data.Items, items, _data.Count);
			return items;
		}

		/// <summary>
		/// Sets the capacity to the actual number of elements in the collection.
		/// </summary>
		public virtual void TrimToSize()
		{_data.SetCapacity(_data.Count);}

		#endregion

		#region Private Methods

		// Add a range of elements to this collection.
		private void AddRange(Torvolio.CaltaRa.Elements.IAECElement[] array, int count)
		{
			// An empty range returns early, before any uniqueness check or growth.
			if (count == 0)
				return;
			// All uniqueness checks run before anything is copied, so a rejected range leaves the
			// list unchanged. Each of the count elements is checked against the list and against
			// the elements before it in the range.
			if (_data.IsUnique)
				for (int n=0; n<count; n++)
				{
					EnsureUniquePrecondition(array[n]);
					for (int m=0; m<n; m++)
						if (array[m] == array[n])
							throw new System.NotSupportedException(
								"Unique collections cannot contain duplicate elements.");
				}
			// The list grows once to fit the whole range instead of growing element by element.
			if (_data.Count + count > _data.Items.Length)
				_data.EnsureCapacity(_data.Count+count);
			Array.Copy(array, 0, _data.Items, _data.Count, count);
			_data.Count += count;
		}

		// If the collection is made unique this is the precondition to test.
		private void EnsureUniquePrecondition()
		{
			Torvolio.CaltaRa.Elements.IAECElement[] items = _data.Items;
			// Each element is compared with its first occurrence. If that occurrence is at a lower
			// index, the element is a duplicate. Index 0 can never have an earlier occurrence, so
			// the loop stops at 1. This costs O(n²) comparisons.
			for (int count=_data.Count-1; count>0; count--)
				if (this.IndexOf(items[count]) < count)
					throw new System.InvalidOperationException(
						"Collection cannot contain duplicate elements.");
		}

		// If the collection is unique this is the precondition to test before
		// inserting a new element.
		private void EnsureUniquePrecondition(Torvolio.CaltaRa.Elements.IAECElement value)
		{
			// IndexOf compares references, so two distinct objects that are logically equal are
			// both accepted. A null is treated as a duplicate of an existing null.
			if (this.IndexOf(value) >= 0)
				throw new System.NotSupportedException(
					"Unique collections cannot contain duplicate elements.");
		}

		// If the collection is unique this is the precondition to test before
		// setting element at a given index.
		private void EnsureUniquePrecondition(Torvolio.CaltaRa.Elements.IAECElement value, int index)
		{
			// An existing index of '-1' means there are no duplicates.
			int existing = IndexOf(value);
			// An existing index of 'index' means that the indexed element gets replaced
			// with the same element.
			if (existing >= 0 && existing != index)
				throw new System.NotSupportedException(
					"Unique collections cannot contain duplicate elements.");
		}

		#endregion

		#region Sealed Enumerator Class

		[Serializable()]
		private sealed class Enumerator : IAECElementEnumerator, IEnumerator
		{
			private readonly Data saved_data;
			private int savedVersion;
			private int index;

			internal Enumerator(Data data)
			{
				saved_data = data;
				// Count is captured as the version that MoveNext compares against. See the note in
				// MoveNext for what this does and does not detect.
				savedVersion = data.Count;
				index = -1;
			}

			public Torvolio.CaltaRa.Elements.IAECElement Current
			{
				[System.Diagnostics.DebuggerStepThrough()]
				get
				{
					// Before the first MoveNext, index is -1. After the last one, it equals Count.
					// Both positions throw instead of returning a stale slot.
					if (index < 0 || index >= saved_data.Count)
						throw new System.InvalidOperationException(
							"Enumerator is not on a collection element.");
					return saved_data.Items[index];
				}
			}
			object IEnumerator.Current {[System.Diagnostics.DebuggerStepThrough()]get {return Current;}}

			public bool MoveNext()
			{
				// The collection has no separate version counter, so Count stands in for one. Any
				// Add, Insert or Remove changes Count and invalidates the enumerator. A setter
				// call, Sort or Reverse leaves Count unchanged and does not.
				if (savedVersion != saved_data.Count)
					throw new System.InvalidOperationException
						("Enumerator invalidated by modification to collection.");
				// The bound is the Count captured at creation or Reset, not the live Count.
				// Because the check above passed, both are equal here.
				return (++index < savedVersion);
			}

			public void Reset()
			{
				// Reset re-captures Count, so an enumerator invalidated by a size change becomes
				// usable again after Reset.
				savedVersion = saved_data.Count;
				index = -1;
			}
		}

		#endregion

		#region Read-Only Wrapper Classes

		/// <summary>
		/// This read-only view over another list's Data throws NotSupportedException on every
		/// mutator that is overridden. The mutators Remove, the IList members and the setters route
		/// through overridden virtual members and so are also blocked.
		/// </summary>
		private sealed class ReadOnlyList : AECElementList
		{
			/// <summary>
			/// The Data instance is stored as is, not copied. This is what makes the source list's
			/// changes visible through the wrapper.
			/// </summary>
			public ReadOnlyList(Data data) : base(data) {}
			
			public override int Capacity {
				[System.Diagnostics.DebuggerStepThrough()]
				get {return base.Capacity;}
				set {throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			}
			public override bool IsFixedSize {[System.Diagnostics.DebuggerStepThrough()]get {return true;}}
			public override bool IsReadOnly {[System.Diagnostics.DebuggerStepThrough()]get {return true;}}
			
			public override bool IsUnique {
				[System.Diagnostics.DebuggerStepThrough()]
				get {return base.IsUnique;}
				set {throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			}
			
			public override Torvolio.CaltaRa.Elements.IAECElement this[int index] {
				[System.Diagnostics.DebuggerStepThrough()]
				get {return base[index];}
				set {throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			}

			public override int Add(Torvolio.CaltaRa.Elements.IAECElement value)
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void AddRange(Torvolio.CaltaRa.Collections.AECElementList collection)
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void AddRange(Torvolio.CaltaRa.Elements.IAECElement[] array)
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void Clear()
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override object Clone()
			{
				Torvolio.CaltaRa.Collections.AECElementList clone
					= (Torvolio.CaltaRa.Collections.AECElementList)base.Clone();
				// Base.Clone produces an independent copy, which is then wrapped so that the clone
				// stays read-only.
				return new ReadOnlyList(clone._data);
			}

			public override void Insert(int index, Torvolio.CaltaRa.Elements.IAECElement value)
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void RemoveAt(int index)
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void RemoveRange(int index, int count)
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void Reverse()
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void Reverse(int index, int count)
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void Sort()
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void Sort(IComparer comparer)
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void Sort(int index, int count, IComparer comparer)
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
			
			public override void TrimToSize()
			{throw new System.NotSupportedException("Read-only collections cannot be modified.");}
		}

		#endregion
	}
	
}
