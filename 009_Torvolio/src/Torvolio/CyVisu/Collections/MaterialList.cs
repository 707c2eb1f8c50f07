using System;
using System.Collections;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Collections
{
	/// <summary>
	/// Implements the <see cref="IMaterialList"/> interface using an array whose size is dynamically increased as required.
	/// </summary>
	/// <threadsafety static="true" instance="false"/>
	[Serializable]
	public class MaterialList : IMaterialList, IList, ICloneable
	{
		/// <summary>
		/// Represents the underlying data of a list instance, shared among
		/// multiple list instances when produced by the static ReadOnly method.
		/// </summary>
		[NineRays.Obfuscator.NotObfuscate]
		private readonly Data _data;

		/// <summary>
		/// Initializes a new instance of the <see cref="MaterialList"/> class that is
		/// initialized with the specified data.
		/// </summary>
		/// <param name="data">The data the list instance is initialized with.</param>
		private MaterialList(Data data)
		{
			// The wrapped list and its source share this one Data object, so changes made through
			// the source list show through the wrapper at once, and a wrapper never holds its own
			// copy.
			this._data = data;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="MaterialList"/> class that is empty and has the
		/// default initial capacity.
		/// </summary>
		public MaterialList()
		{
			_data = new Data();
			this._data.Items = new IMaterial[Data.DefaultCapacity];
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="MaterialList"/> class that is empty and has the
		/// specified initial capacity.
		/// </summary>
		/// <param name="capacity">The initial capacity of the list.</param>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="capacity"/> is negative.</exception>
		public MaterialList(int capacity)
		{
			if (capacity < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");

			this._data = new Data();
			// A capacity of zero is allowed and gives an empty array, which grows to
			// DefaultCapacity on the first Add.
			this._data.Items = new IMaterial[capacity];
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="MaterialList"/> class that
		/// contains elements copied from the specified list.
		/// </summary>
		/// <param name="collection">The list whose elements are copied to the new list.</param>
		/// <exception cref="ArgumentNullException"><paramref name="collection"/> is a null reference.</exception>
		public MaterialList(MaterialList collection)
		{
			if (collection == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");

			this._data = new Data();
			// The new array is sized to the source's Count, so an empty source gives a zero-length
			// array that grows to DefaultCapacity on the first Add.
			this._data.Items = new IMaterial[collection.Count];
			// The source's backing array is passed with its Count, so only its live elements are
			// copied. The source's IsUnique setting is not carried over, and the new list starts
			// with duplicates allowed.
			AddRange(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="MaterialList"/> class that
		/// contains the elements of the specified array.
		/// </summary>
		/// <param name="array">The array whose elements are copied to the new list.</param>
		/// <exception cref="ArgumentNullException"><paramref name="array"/> is a null reference.</exception>
		public MaterialList(IMaterial[] array)
		{
			if (array == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("array");

			this._data = new Data();
			// A zero-length array gives a zero-length backing array; AddRange then returns at
			// once, and the first Add grows the array to DefaultCapacity.
			this._data.Items = new IMaterial[array.Length];
			AddRange(array, array.Length);
		}

		/// <summary>
		/// Gets or sets the number of elements that the list can contain without resizing.
		/// </summary>
		/// <returns>The number of elements the list can contain without resizing.</returns>
		/// <exception cref="ArgumentOutOfRangeException">The specified value is less than <see cref="MaterialList.Count"/>.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual int Capacity
		{
			get 
			{
				return this._data.Items.Length;
			}
			set
			{
				// The capacity may not drop below Count, so setting it can never discard elements.
				if (value < this._data.Count)
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");

				this._data.SetCapacity(value);
			}
		}

		/// <summary>
		/// Gets the number of elements contained in the list.
		/// </summary>
		/// <returns>The number of elements contained in the list.</returns>
		public int Count
		{
			get 
			{
				return this._data.Count;
			}
		}

		/// <summary>
		/// Gets a value that indicates whether the list has a fixed size.
		/// </summary>
		/// <returns>true, if the list has a fixed size; otherwise, false.</returns>
		public virtual bool IsFixedSize
		{
			get 
			{
				return false;
			}
		}
    
		/// <summary>
		/// Gets a value that indicates whether the list is read-only.
		/// </summary>
		/// <returns>true, if the list is read-only; otherwise, false.</returns>
		public virtual bool IsReadOnly
		{
			get 
			{
				return false;
			}
		}

		/// <summary>
		/// Gets a value that indicates whether access to the list is synchronized (thread-safe).
		/// </summary>
		/// <returns>true, if access to the list is synchronized (thread-safe); otherwise, false.</returns>
		/// <remarks>This member always returns false.</remarks>
		public bool IsSynchronized
		{
			get 
			{
				return false;
			}
		}

		/// <summary>
		/// Gets or sets a value that determines whether this list can contain duplicate elements.
		/// </summary>
		/// <returns>
		/// true, if the list can contain duplicate elements; otherwise, false.
		/// </returns>
		/// <exception cref="InvalidOperationException">The specified value is false and the collection already contains duplicate elements.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual bool IsUnique
		{
			get 
			{
				return this._data.IsUnique;
			}
			set
			{
				// Setting the value the property already has returns early, so an already unique
				// list is not scanned again.
				if (value == this._data.IsUnique)
					return;

				// The contents are checked only when uniqueness is switched on. If duplicates
				// exist, the exception is thrown before IsUnique changes, so the flag stays false.
				if (value)
					CheckValidState();

				this._data.IsUnique = value;
			}
		}

		/// <summary>
		/// Gets or sets the element at the specified index of the list.
		/// </summary>
		/// <param name="index">The zero-based index of the list element.</param>
		/// <returns>The element at the specified index of the list.</returns>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is out of bounds (less than 0 or not less than <see cref="MaterialList.Count"/>).</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		/// <exception cref="NotSupportedException">The specified value would cause the collection to contain duplicate elements.</exception>
		public virtual IMaterial this[int index]
		{
			get 
			{
				if (index < 0)
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, 
                        "MaterialCollection.get[]: Argument cannot be negative.");
				if (index >= this._data.Count)
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, 
                        "MaterialCollection.get[]: Argument must be less than Count.");

				return this._data.Items[index];
			}
			set 
			{
				if (index < 0)
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, 
                        "MaterialCollection.set[]: Argument cannot be negative.");
				if (index >= this._data.Count)
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, 
                        "MaterialCollection.set[]: Argument must be less than Count.");

				// The index is passed along so that storing an element back at its own position
				// does not count as a duplicate.
				if (this._data.IsUnique)
					CheckDuplicate(value, index);

				this._data.Items[index] = value;
			}
		}

		/// <summary>
		/// Gets or sets the element at the specified index of the list.
		/// </summary>
		/// <param name="index">The zero-based index of the list element.</param>
		/// <returns>The element at the specified index of the list.</returns>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is out of bounds (less than 0 or not less than <see cref="MaterialList.Count"/>).</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		/// <exception cref="NotSupportedException">The specified value would cause the collection to contain duplicate elements.</exception>
		object IList.this[int index]
		{
			get
			{
				return this[index];
			}
			set
			{
				// The cast throws InvalidCastException for an object that is not an IMaterial;
				// null passes the cast.
				this[index] = (IMaterial)value;
			}
		}

		/// <summary>
		/// Gets an object that can be used to synchronize access to the list.
		/// </summary>
		/// <returns>An object that can be used to synchronize access to the list.</returns>
		public object SyncRoot
		{
			get 
			{
				// The shared Data object is returned, so a list and every read-only wrapper made
				// from it lock on the same object.
				return this._data;
			}
		}

		/// <summary>
		/// Adds the specified element to the end of the list.
		/// </summary>
		/// <param name="value">The element to add to the list.</param>
		/// <returns>The zero-based index of the added element.</returns>
		/// <exception cref="NotSupportedException">The collection is unique and already contains the specified element.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual int Add(IMaterial value)
		{
			if (this._data.IsUnique)
				CheckDuplicate(value);

			int count = this._data.Count;
			// The array grows only when it is full, so Add costs a resize only when the capacity
			// has run out.
			if (count == this._data.Items.Length)
				this._data.EnsureCapacity(count + 1);
			this._data.Items[count] = value;
			// Count is raised after the store, and the value from before the raise is the index
			// where the new element went.
			return this._data.Count++;
		}

		/// <summary>
		/// Adds the specified element to the end of the list.
		/// </summary>
		/// <param name="value">The element to add to the list.</param>
		/// <returns>The zero-based index of the added element.</returns>
		/// <exception cref="NotSupportedException">The collection is unique and already contains the specified element.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		int IList.Add(object value)
		{
			// A non-material argument fails at this cast before any duplicate check.
			return Add((IMaterial)value);
		}

		/// <summary>
		/// Adds the elements of the specified list to the end of the list.
		/// </summary>
		/// <param name="collection">The list whose elements to add to the list.</param>
		/// <exception cref="ArgumentNullException"><paramref name="collection"/> is a null reference.</exception>
		/// <exception cref="NotSupportedException">The collection is unique and already contains an element of the specified collection.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void AddRange(MaterialList collection)
		{
			if (collection == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");

			AddRange(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Adds the elements of the specified array to the end of the list.
		/// </summary>
		/// <param name="array">The array whose elements to add to the list.</param>
		/// <exception cref="ArgumentNullException"><paramref name="array"/> is a null reference.</exception>
		/// <exception cref="NotSupportedException">The collection is unique and already contains an element of the specified collection.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void AddRange(IMaterial[] array)
		{
			if (array == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("array");

			AddRange(array, array.Length);
		}

		/// <summary>
		/// Returns a zero-based index of the specified element in the entire list, or a negative value if this list does not contain the element.
		/// </summary>
		/// <param name="value">The element to locate in the list. The value can be a null reference.</param>
		/// <returns>A zero-based index of the element, if it is contained in the list; otherwise, a negative value.</returns>
		public int BinarySearch(IMaterial value, IComparer comparer)
		{
			// The search covers only the first Count slots, so the empty slots beyond them never
			// reach the comparer. The range must already be sorted by the same comparer, or the
			// result has no meaning.
			return Array.BinarySearch(this._data.Items, 0, this._data.Count, value, comparer);
		}

		/// <summary>
		/// Returns a zero-based index of the specified element within the specified range of elements, or a negative value if this list does not contain the element within the specified range.
		/// </summary>
		/// <param name="index">The zero-based index at which the search starts.</param>
		/// <param name="count">The size of the range of elements to search.</param>
		/// <param name="value">The element to locate in the list. The value can be a null reference.</param>
		/// <returns>A zero-based index of the element within the specified range, if it is contained in the list; otherwise, a negative value.</returns>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is out of bounds (less than 0 or greater than <see cref="MaterialList.Count"/>).</exception>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="count"/> is out of bounds (less than 0 or would cause access or a range outside of this list).</exception>
		/// <exception cref="ArgumentException"><paramref name="index"/> and <paramref name="count"/> do not specify a valid range in the collection.</exception>
		public int BinarySearch(int index, int count, IMaterial value, IComparer comparer)
		{
			if (index < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			// Together with the two checks above, this keeps the range inside the live elements.
			// For example, with a Count of 5, index 3 and count 2 pass, and index 3 and count 3
			// throw.
			if (index + count > this._data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");

			return Array.BinarySearch(this._data.Items, index, count, value, comparer);
		}

		/// <summary>
		/// Removes all elements from the list.
		/// </summary>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void Clear()
		{
			// An empty list returns without touching the array.
			if (this._data.Count == 0)
				return;

			// Only the used slots are cleared, so the references are dropped but the capacity is
			// kept.
			Array.Clear(this._data.Items, 0, this._data.Count);
			this._data.Count = 0;
		}

		/// <summary>
		/// Creates a shallow copy of the list.
		/// </summary>
		/// <returns>A shallow copy of the list.</returns>
		public virtual object Clone()
		{
			// The clone is sized to Count, not to the source's capacity.
			MaterialList clone = new MaterialList(this._data.Count);
			Array.Copy(this._data.Items, 0, clone._data.Items, 0, this._data.Count);
			clone._data.Count = this._data.Count;
			// The clone keeps the uniqueness setting of the source. The elements themselves are
			// shared with the source, not copied.
			clone._data.IsUnique = this._data.IsUnique;
			return clone;
		}

		/// <summary>
		/// Determines whether the specified element is in the list.
		/// </summary>
		/// <param name="value">The element to locate in the list. The value can be a null reference.</param>
		/// <returns>
		/// true, if the specified element is in the list; otherwise, false.
		/// </returns>
		public bool Contains(IMaterial value)
		{
			return IndexOf(value) >= 0;
		}

		/// <summary>
		/// Determines whether the specified element is in the list.
		/// </summary>
		/// <param name="value">The element to locate in the list. The value can be a null reference.</param>
		/// <returns>
		/// true, if the specified element is in the list; otherwise, false.
		/// </returns>
		bool IList.Contains(object value)
		{
			return Contains((IMaterial)value);
		}

		/// <summary>
		/// Creates a <I>deep</I> copy of the list. The new list contains its own
		/// copies of the current list's contents.
		/// </summary>
		/// <returns>A <I>deep</I> copy of the list.</returns>
		/// <remarks>The method creates a separate copy of each non-null element of the list 
		/// by calling each element's Clone() method to create the copy.</remarks>
		public MaterialList Copy() 
		{
			// Each non-null element must implement ICloneable, because the cast throws if it does
			// not. Null slots stay null in the copy, and the copy starts with duplicates allowed.
			int count = this._data.Count;
			MaterialList copy = new MaterialList(count);
			IMaterial[]	 thisItems = this._data.Items;
			IMaterial[]  copyItems = copy._data.Items;

			for (int n = 0; n < count; n++)
			{
				if (thisItems[n] != null)
					copyItems[n] = (IMaterial)((ICloneable)thisItems[n]).Clone();
			}

			// Count is set directly because the elements were written straight into the backing
			// array without going through Add.
			copy._data.Count = count;
			return copy;
		}

		/// <summary>
		/// Copies the entire list to a compatible one-dimensional array, starting
		/// at the beginning of the target array.
		/// </summary>
		/// <param name="array">The one-dimensional array that is the destination of the elements copied from the list.</param>
		/// <exception cref="ArgumentNullException"><paramref name="array"/> is a null reference.</exception>
		/// <exception cref="ArgumentException"><paramref name="array"/> is multidimensional. </exception>
		/// <exception cref="ArgumentException">The number of elements in the list is greater than the available space from the <paramref name="arrayIndex"/> to the end of the destination array.</exception>
		public void CopyTo(IMaterial[] array)
		{
			CopyTo(array, 0);
		}

		/// <summary>
		/// Copies the entire list to a compatible one-dimensional array, starting
		/// at the specified index of the target array.
		/// </summary>
		/// <param name="array">The one-dimensional array that is the destination of the elements copied from the list.</param>
		/// <param name="arrayIndex">The zero-based index in <paramref name="array"/> at which copying starts.</param>
		/// <exception cref="ArgumentNullException"><paramref name="array"/> is a null reference.</exception>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="arrayIndex"/> is less than 0.</exception>
		/// <exception cref="ArgumentException"><paramref name="array"/> is multidimensional. </exception>
		/// <exception cref="ArgumentException"><paramref name="arrayIndex"/> is equal to or greater than the length of <paramref name="array"/>. </exception>
		/// <exception cref="ArgumentException">The number of elements in the list is greater than the available space from the <paramref name="arrayIndex"/> to the end of the destination <paramref name="array"/>.</exception>
		public void CopyTo(IMaterial[] array, int arrayIndex)
		{
			((ICollection)this).CopyTo((Array)array, arrayIndex);
		}

		/// <summary>
		/// Copies the entire list to a compatible one-dimensional array, starting
		/// at the specified index of the target array.
		/// </summary>
		/// <param name="array">The one-dimensional array that is the destination of the elements copied from the list.</param>
		/// <param name="arrayIndex">The zero-based index in <paramref name="array"/> at which copying starts.</param>
		/// <exception cref="ArgumentNullException"><paramref name="array"/> is a null reference.</exception>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="arrayIndex"/> is less than 0.</exception>
		/// <exception cref="ArgumentException"><paramref name="array"/> is multidimensional. </exception>
		/// <exception cref="ArgumentException"><paramref name="arrayIndex"/> is equal to or greater than the length of <paramref name="array"/> or the number of elements in the source list is greater than the available space from the index to the end of the destination array.</exception>
		void ICollection.CopyTo(Array array, int arrayIndex)
		{
			// The target is checked before copying, so a bad target throws without writing
			// anything into it.
			this._data.CheckTargetArray(array, arrayIndex);
			Array.Copy(this._data.Items, 0, array, arrayIndex, this._data.Count);
		}
  
		/// <summary>
		/// Returns an enumerator that iterates through the list.
		/// </summary>
		/// <returns>An enumerator that iterates through the list.</returns>
		public IMaterialEnumerator GetEnumerator()
		{
			return new ListEnumerator(this._data);
		}

		/// <summary>
		/// Returns an enumerator that iterates through the list.
		/// </summary>
		/// <returns>An enumerator that iterates through the list.</returns>
		IEnumerator IEnumerable.GetEnumerator()
		{			
			// The list's own enumerator also implements IEnumerator, so this cast never fails.
			return (IEnumerator)GetEnumerator();
		}

		/// <summary>
		/// Determines the index of a specific element in the list.
		/// </summary>
		/// <param name="value">The element to locate in the list. The value can be a null reference.</param>
		/// <returns>The index of the element, if found in the list; otherwise, the value -1.</returns>
		public int IndexOf(IMaterial value)
		{
			int        count = this._data.Count;
			IMaterial[] items = this._data.Items;

			// Null is searched for separately, so a list can hold null and find it, and a null
			// argument is never dereferenced.
			if (value == null)
			{
				for (int n = 0; n < count; n++)
				{
					if (items[n] == null)
						return n;
				}
				return -1;
			}
			else
			{
				for (int n = 0; n < count; n++)
				{
					// Elements are compared with the == operator on the interface type, which
					// compares references. Equals is never called.
					if (value == items[n])
						return n;
				}
				return -1;
			}
		}

		/// <summary>
		/// Determines the index of a specific item in the list.
		/// </summary>
		/// <param name="value">The element to locate in the list. The value can be a null reference.</param>
		/// <returns>The index of the element, if found in the list; otherwise, the value -1.</returns>
		int IList.IndexOf(object value)
		{
			return IndexOf((IMaterial)value);
		}

		/// <summary>
		/// Inserts an element to the list at the specified index.
		/// </summary>
		/// <param name="index">The zero-based index at which <paramref name="value"/> should be inserted.</param>
		/// <param name="value">The element to insert into the list.</param>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is less than 0.</exception>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is greater than <see cref="MaterialList.Count"/>.</exception>
		/// <exception cref="NotSupportedException">The collection is unique and already contains the specified element.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void Insert(int index, IMaterial value)
		{
			int count = this._data.Count;
			if (index < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			// index may equal Count, which appends. Only values above Count throw.
			if (index > count)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");

			if (this._data.IsUnique)
				CheckDuplicate(value);

			// The array is grown before the shift, so the shift always has room for one more
			// element.
			if (count == this._data.Items.Length)
				this._data.EnsureCapacity(count + 1);
			// Elements from index onward move up by one. When index equals Count the element is
			// appended and nothing moves.
			if (index < count)
				Array.Copy(this._data.Items, index, this._data.Items, index + 1, count - index);

			this._data.Items[index] = value;
			this._data.Count++;
		}

		/// <summary>
		/// Inserts an element to the list at the specified index.
		/// </summary>
		/// <param name="index">The zero-based index at which <paramref name="value"/> should be inserted.</param>
		/// <param name="value">The element to insert into the list.</param>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is less than 0.</exception>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is greater than <see cref="MaterialList.Count"/>.</exception>
		/// <exception cref="NotSupportedException">The collection is unique and already contains the specified element.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		void IList.Insert(int index, object value)
		{
			Insert(index, (IMaterial)value);
		}

		/// <summary>
		/// Returns a read-only <see cref="MaterialList"/> wrapper for the specified list.
		/// </summary>
		/// <param name="collection">The list to wrap.</param>
		/// <returns>A read-only <see cref="MaterialList"/> wrapper around the list.</returns>
		/// <exception cref="ArgumentNullException"><paramref name="collection"/> is a null reference.</exception>
		public static MaterialList ReadOnly(MaterialList collection)
		{
			if (collection == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");
			// The new wrapper shares the source's Data rather than copying it, so the read-only
			// view always shows the current contents of the source list. Only the wrapper's
			// overrides reject changes; the source list can still change.
			return new ReadOnlyMaterialList(collection._data);
		}

		/// <summary>
		/// Removes the first occurrence of a specific element from the list.
		/// </summary>
		/// <param name="value">The element to remove from the list.</param>
		public void Remove(IMaterial value)
		{
			int index = IndexOf(value);
			if (index >= 0)
				RemoveAt(index);
		}

		/// <summary>
		/// Removes the first occurrence of a specific item from the list.
		/// </summary>
		/// <param name="value">The element to remove from the list.</param>
		void IList.Remove(object value)
		{
			Remove((IMaterial)value);
		}

		/// <summary>
		/// Removes the element at the specified index of the list.
		/// </summary>
		/// <param name="index">The zero-based index of the element to remove.</param>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is out of bounds (less than 0 or not less than <see cref="MaterialList.Count"/>).</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void RemoveAt(int index)
		{
			if (index < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (index >= this._data.Count)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");

			// d is the same object as _data, so lowering d.Count changes the list's Count.
			Data d = this._data; int n, count; IMaterial[] items;

			// Count is lowered first; the new Count n is also the index of the last slot in use.
			// For example, with 5 elements and index 1, n is 4 and the three elements at 2 to 4
			// move down to 1 to 3.
			n = count = --d.Count;

			items = this._data.Items;
			if (index < n)
				Array.Copy(items, index + 1, items, index, n - index);

			// The vacated last slot is set to null so that the backing array no longer refers to
			// the removed material.
			items[n] = null;
		}

		/// <summary>
		/// Removes a range of elements from the list.
		/// </summary>
		/// <param name="index">The zero-based index where copying from should commence.</param>
		/// <param name="count">The number of elements to remove.</param>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is less than 0.</exception>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="count"/> is less than 0.</exception>
		/// <exception cref="ArgumentException"><paramref name="index"/> and <paramref name="count"/> do not specify a valid range in the list.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void RemoveRange(int index, int count)
		{
			if (index < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if (index + count > this._data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");

			// A zero count returns after the range checks, so an empty removal still rejects bad
			// arguments.
			if (count == 0)
				return;

			// Count is lowered before the shift, so it equals the number of elements that remain.
			// For example, with 10 elements, index 2 and count 3, Count becomes 7, the five
			// elements at 5 to 9 move to 2 to 6, and slots 7 to 9 are cleared.
			this._data.Count -= count; 
			if (index < this._data.Count)
				Array.Copy(this._data.Items, index + count, this._data.Items, index, this._data.Count - index);
			// The count slots at the end are cleared so the array drops its references to the
			// removed materials.
			Array.Clear(this._data.Items, this._data.Count, count);
		}

		/// <summary>
		/// Reverses the order of the elements of the list.
		/// </summary>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void Reverse()
		{
			// Only the live elements are reversed, so the spare slots stay at the end.
			if (this._data.Count > 1)
				Array.Reverse(this._data.Items, 0, this._data.Count);
		}

		/// <summary>
		/// Reverses the order of a range of elements of the list.
		/// </summary>
		/// <param name="index">The zero-based index where reversing of the order of the elements should commence.</param>
		/// <param name="count">The number of elements to reverse.</param>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is less than 0.</exception>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="count"/> is less than 0.</exception>
		/// <exception cref="ArgumentException"><paramref name="index"/> and <paramref name="count"/> do not specify a valid range in the list.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void Reverse(int index, int count)
		{
			if (index < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if (index + count > this._data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");

			// A range of fewer than two elements is already in order, so the call is skipped.
			if (count > 1 && this._data.Count > 1)
				Array.Reverse(this._data.Items, index, count);
		}

		/// <summary>
		/// Sorts the elements in the entire list.
		/// </summary>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void Sort()
		{
			// Sorting stops at Count so that the null slots in the spare capacity are not sorted
			// in among the elements. With fewer than two elements there is nothing to sort.
			if (this._data.Count > 1)
				Array.Sort<IMaterial>(this._data.Items, 0, this._data.Count);
		}

		/// <summary>
		/// Sorts the elements in the entire list using the specified comparer.
		/// </summary>
		/// <param name="comparer">The <see cref="IComparer"/> implementation to use when comparing elements; or null object, to use the default comparer.</param>
		/// <exception cref="ArgumentException">The comparer is a null reference, and the default comparer cannot find an implementation of the <see cref="IComparable"/> interface for one or more elements in the list.</exception>
		/// <exception cref="InvalidOperationException">The comparer is a null reference, and the default comparer cannot find an implementation of the <see cref="IComparable"/> interface for one or more elements in the list.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void Sort(IComparer comparer)
		{
			if (this._data.Count > 1)
				Array.Sort(this._data.Items, 0, this._data.Count, comparer);
		}

		/// <summary>
		/// Sorts the elements in a range of elements in the list using the specified comparer.
		/// </summary>
		/// <param name="index">The zero-based index where sorting of the elements should commence.</param>
		/// <param name="count">The number of elements to sort.</param>
		/// <param name="comparer">The <see cref="IComparer"/> implementation to use when comparing elements; or null object to use the default comparer.</param>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is less than 0.</exception>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="count"/> is less than 0.</exception>
		/// <exception cref="ArgumentException"><paramref name="index"/> and <paramref name="count"/> do not specify a valid range in the list.</exception>
		/// <exception cref="ArgumentException">The comparer is a null reference, and the default comparer cannot find an implementation of the <see cref="IComparable"/> interface for one or more elements in the list.</exception>
		/// <exception cref="InvalidOperationException">The comparer is a null reference, and the default comparer cannot find an implementation of the IComparable interface for one or more elements in the list.</exception>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void Sort(int index, int count, IComparer comparer)
		{
			if (index < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if (index + count > this._data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");

			// A range of fewer than two elements is already sorted, so the call is skipped; the
			// range checks above still run first.
			if (count > 1 && this._data.Count > 1)
				Array.Sort(this._data.Items, index, count, comparer);
		}

		/// <summary>
		/// Copies the elements of the list to a new array.
		/// </summary>
		/// <returns>An array containing copies of the elements of the list.</returns>
		public IMaterial[] ToArray()
		{
			// The array is sized to Count, so it never includes the spare slots.
			IMaterial[] array = new IMaterial[this._data.Count];
			Array.Copy(this._data.Items, array, this._data.Count);
			return array;
		}

		/// <summary>
		/// Sets the capacity to the actual number of elements in the list.
		/// </summary>
		/// <exception cref="NotSupportedException">The collection is read-only.</exception>
		public virtual void TrimToSize()
		{
			// Capacity shrinks to Count, or becomes DefaultCapacity when the list is empty.
			this._data.SetCapacity(this._data.Count);
		}

		/// <summary>
		/// Searches the list for a material with specified name.
		/// </summary>
		/// <param name="materialName">The name of the material to locate in the list.</param>
		/// <returns>
		/// The IMaterial object, if it is contained in the list; otherwise, null.
		/// </returns>
		public IMaterial FindMaterial(string materialName)
		{
			int        count = this._data.Count;
			IMaterial[] items = this._data.Items;
			for (int n = 0; n < count; n++)
			{
				// Null slots are skipped so that reading Name never hits a null element.
				if (items[n] != null)
				{
					// Names are compared ignoring case using the current culture, and the first
					// match in list order is returned.
					if (String.Compare(items[n].Name, materialName, true) == 0)
						return items[n];
				}
			}
			return null;
		}

		/// <summary>
		/// Searches the list for a material with the specified GUID.
		/// </summary>
		/// <param name="materialGuid">The GUID of the material to locate in the list.</param>
		/// <returns>
		/// The IMaterial object, if it is contained in the list; otherwise, null.
		/// </returns>
		public IMaterial FindMaterial(Guid materialGuid)
		{
			int        count = this._data.Count;
			IMaterial[] items = this._data.Items;
			for (int n = 0; n < count; n++)
			{
                if (items[n] != null)
                {
                    // The first element whose GUID matches is returned, or null if none matches.
                    if (items[n].GUID == materialGuid)
                        return items[n];
                }
            }
			return null;
		}

		/// <summary>
		/// Clears the material list while decreasing the reference count of the materials by one.
		/// </summary>
		public void ClearAndDispose()
		{
			// Each material has LockDispose turned off and its ReferenceCount lowered by one
			// before the list is cleared. The loop does not change Count, so the enumerator is not
			// invalidated.
			foreach (IMaterial mat in this)
			{
				mat.LockDispose = false;
				mat.ReferenceCount--;
			}
			// Clear runs after the loop, because clearing first would leave nothing to release.
			this.Clear();
		}

		/// <summary>
		/// Adds the elements of an array to the end of this MaterialList instance.
		/// </summary>
		/// <param name="array"></param>
		/// <param name="count"></param>
		private void AddRange(IMaterial[] array, int count)
		{
			// An empty source returns at once without any duplicate check or resize.
			if (count == 0)
				return;

			if (this._data.IsUnique)
			{
				// On a unique list each of the count source elements is checked against the
				// existing contents and against the elements before it in the range, before
				// anything is copied, so a failed check leaves the list unchanged.
				for (int i = 0; i < count; i++)
				{
					CheckDuplicate(array[i]);
					if (Array.IndexOf(array, array[i], 0, i) >= 0)
						throw new NotSupportedException(
							"Unique collections cannot contain duplicate elements.");
				}
			}
			// Growth happens once for the whole range rather than once per element.
			if (this._data.Count + count > this._data.Items.Length)
				this._data.EnsureCapacity(this._data.Count + count);
			// Only the first count elements of the source are copied, so a list's spare capacity
			// is never copied into another list.
			Array.Copy(array, 0, this._data.Items, this._data.Count, count);
			this._data.Count += count;
		}
		/// <summary>
		/// Helper method to throw an InvalidOperationException when the list
		/// contains duplicate elements. 
		/// </summary>
		/// <exception cref="InvalidOperationException">The list contains duplicate elements.</exception>
		private void CheckValidState()
		{
			IMaterial[] items = this._data.Items;
			// The loop walks downward and stops at index 1, because element 0 can have no earlier
			// copy. IndexOf returns the first match, so a result below i means an equal element
			// sits in front of position i.
			for (int i = this._data.Count - 1; i > 0; i--)
			{
				if (IndexOf(items[i]) < i)	// not unique?
					throw new InvalidOperationException(
						"Collection cannot contain duplicate elements.");
			}
		}

		/// <summary>
		/// Helper method to throw a NotSupportedException when the list already
		/// contains a particular input element. 
		/// </summary>
		/// <param name="value">The element to check.</param>
		/// <exception cref="NotSupportedException">The list already contains the particular element.</exception>
		private void CheckDuplicate(IMaterial value)
		{
			// IndexOf compares references, so two different material objects that are equal in
			// content are still both accepted.
			if (IndexOf(value) >= 0)
				throw new NotSupportedException(
					"Unique collections cannot contain duplicate elements.");
		}

		/// <summary>
		/// Helper method to throw a NotSupportedException when the list already
		/// contains a particular input element but at a position other than the
		/// index of where the input element might be set.
		/// </summary>
		/// <param name="value">The element to check.</param>
		/// <param name="index">The index to check.</param>
		/// <exception cref="NotSupportedException">The list already contains the particular element but at a position other than index.</exception>
		private void CheckDuplicate(IMaterial value, int index)
		{
			// A match at the same index is allowed, because that slot is the one being replaced.
			int i = IndexOf(value);
			if (i >= 0 && i != index)
				throw new NotSupportedException(
					"Unique collections cannot contain duplicate elements.");
		}

		/// <summary>
		/// Holds the stored data for <see cref="MaterialList"/> instances.
		/// </summary>
		/// <threadsafety static="true" instance="false"/>
		[Serializable]
		[NineRays.Obfuscator.NotObfuscate]
		private sealed class Data
		{
			/// <summary>
			/// Specifies the default initial capacity of the list.
			/// </summary>
			[NineRays.Obfuscator.NotObfuscate]
			public const int DefaultCapacity = 16;

			/// <summary>
			/// Specifies the backing array of the list data.
			/// </summary>
			[NineRays.Obfuscator.NotObfuscate]
			public IMaterial[] Items;

			/// <summary>
			/// Specifies the number of valid elements in the list data.
			/// </summary>
			[NineRays.Obfuscator.NotObfuscate]
			public int Count;

			/// <summary>
			/// Specifies whether the list can contain duplicate elements.
			/// </summary>
			[NineRays.Obfuscator.NotObfuscate]
			public bool IsUnique;

			/// <summary>
			/// Verifies that target array is not null, has only one dimension,
			/// the array index is valid, and there is enough room from the array
			/// index to the end of the source array to store the list's elements.
			/// </summary>
			/// <param name="array">The target array.</param>
			/// <param name="arrayIndex">The index into the target array at which to start copying the list's elements.</param>
			/// <exception cref="ArgumentNullException"><paramref name="array"/> is a null reference.</exception>
			/// <exception cref="ArgumentException"><paramref name="array"/> is multidimensional.</exception>
			/// <exception cref="ArgumentOutOfRangeException"><paramref name="arrayIndex"/> is less than 0.</exception>
			/// <exception cref="ArgumentException"><paramref name="arrayIndex"/> is equal to or greater than the length of <paramref name="array"/>. </exception>
			/// <exception cref="ArgumentException">The number of elements in the list is greater than the available space from the <paramref name="arrayIndex"/> to the end of the source array.</exception>
			public void CheckTargetArray(Array array, int arrayIndex)
			{
				if (array == null)
					throw new Torvolio.PrilaZo.BaseArgumentNullException("array");
				if (array.Rank > 1)
					throw new ArgumentException("Argument cannot be multidimensional.", "array");
				// An empty list copied to index 0 passes even for a zero-length array, before the
				// checks that would reject that index.
				if (arrayIndex == 0 && this.Count == 0)
					return;
				if (arrayIndex < 0)
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("arrayIndex", arrayIndex, "Argument cannot be negative.");
				// Any index at or past the array's end throws, even when the list is empty, as
				// long as the index is not 0.
				if (arrayIndex >= array.Length)
					throw new ArgumentException("Argument must be less than array length.", "arrayIndex");
				// The room from arrayIndex to the end must hold Count elements. For example, a
				// length-10 array at index 7 has room for 3.
				if (this.Count > array.Length - arrayIndex)
					throw new ArgumentException("Argument section must be large enough for collection.", "array");
			}

			/// <summary>
			/// Ensures that the list's capacity is at least set to the specified minimum.
			/// </summary>
			/// <param name="minimum">The minimum required capacity for the list.</param>
			public void EnsureCapacity(int minimum)
			{
				// Capacity doubles from the current length, or starts at DefaultCapacity when the
				// array is empty, and rises to the requested minimum if doubling is not enough.
				// For example, a length of 16 with a minimum of 17 gives 32, and a length of 16
				// with a minimum of 40 gives 40.
				int capacity = (this.Items.Length == 0 ? DefaultCapacity : this.Items.Length * 2);
				if (capacity < minimum) 
                    capacity = minimum;
				SetCapacity(capacity);
			}
			/// <summary>
			/// Sets the capacity of the list to the specified value.
			/// </summary>
			/// <param name="capacity">The required capacity of the list.</param>
			public void SetCapacity(int capacity)
			{
				// When the requested size equals the current length, the method returns without
				// allocating, so the existing array is kept as it is.
				if (capacity == this.Items.Length)
					return;
				// A zero capacity gives a fresh array of DefaultCapacity rather than an empty one,
				// so TrimToSize on an empty list leaves room for 16 elements. Nothing is copied
				// here, because Count can only be zero when this branch is reached.
				if (capacity == 0)
				{
					this.Items = new IMaterial[DefaultCapacity];
					return;
				}
				IMaterial[] newItems = new IMaterial[capacity];
				// Only the first Count slots are copied; the slots beyond them hold no elements,
				// and the new array starts with those slots empty.
				Array.Copy(this.Items, newItems, this.Count);
				this.Items = newItems;
			}
		}

		/// <summary>
		/// Implements the <see cref="IMaterialEnumerator"/> interface using
		/// an array to iterate over its elements.
		/// </summary>
		/// <threadsafety static="true" instance="false"/>
		[Serializable]
		private sealed class ListEnumerator : IMaterialEnumerator, IEnumerator
		{
			/// <summary>
			/// Specifies the list data of the list to iterate over.
			/// </summary>
			private readonly Data _list;

			/// <summary>
			/// Specifies the number of elements in the list as of when the enumerator was obtained.
			/// </summary>
			private int _count;

			/// <summary>
			/// Specifies the index of the current number in the iteration.
			/// </summary>
			private int _index;

			/// <summary>
			/// Initializes a new instance of the <see cref="ListEnumerator"/> class.
			/// </summary>
			/// <param name="list">The list to iterate over.</param>
			internal ListEnumerator(Data list)
			{
				this._list = list;
				// The Count is taken once here and used by MoveNext to detect changes made to the
				// list later.
				this._count = list.Count;
				this._index = -1;
			}

			/// <summary>
			/// Gets the current element in the iteration.
			/// </summary>
			/// <returns>The element in the list at the current position of the enumerator.</returns>
			/// <exception cref="InvalidOperationException">The enumerator has not started enumerating yet or has already reached the end of enumeration.</exception>
			public IMaterial Current
			{
				get 
				{
					// The index is checked against the live Count, not the Count taken when the
					// enumerator was made, so after elements are removed Current throws instead of
					// returning a stale slot.
					if (this._index < 0 || this._index >= this._list.Count)
						throw new InvalidOperationException("Enumerator is not on a collection element.");

					return this._list.Items[this._index];
				}
			}

			/// <summary>
			/// Gets the current element in the iteration.
			/// </summary>
			/// <returns>The element in the list at the current position of the enumerator.</returns>
			/// <exception cref="InvalidOperationException">The enumerator has not started enumerating yet or has already reached the end of enumeration.</exception>
			object IEnumerator.Current
			{
				get 
				{
					return Current;
				}
			}

			/// <summary>
			/// Advances the enumerator to the next element of the list.
			/// </summary>
			/// <returns>true, if the enumerator was successfully advanced to the next element; false, if the enumerator has passed the end of the list.</returns>
			/// <exception cref="InvalidOperationException">The collection was modified after the enumerator was created.</exception>
			public bool MoveNext()
			{
				// The enumerator only compares the element count, so any Add, Insert or Remove
				// makes the next MoveNext throw. A setter, Sort or Reverse that leaves Count
				// unchanged does not invalidate the enumerator.
				if (this._count != this._list.Count) 
					throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
			
				// The index is moved forward before the compare, so the first call moves from -1
				// to 0. Once the end is passed, every later call keeps returning false.
				return ++this._index < this._count;
			}

			/// <summary>
			/// Sets the enumerator to its initial position, which is before the first element in the list.
			/// </summary>
			public void Reset()
			{
				// Reset takes the current Count, so an enumerator that was invalidated by a change
				// can be used again after Reset.
				this._count = this._list.Count;
				this._index = -1;
			}
		}

		/// <summary>
		/// Implements the <see cref="IMaterialCollection"/> interface 
		/// as a read-only list collection using the <see cref="MaterialList"/> class.
		/// </summary>
		/// <threadsafety static="true" instance="false"/>
		private sealed class ReadOnlyMaterialList : MaterialList
		{
            /// <summary>
            /// Initializes a new instance of the <see cref="ReadOnlyMaterialList"/> class.
            /// </summary>
            /// <param name="data">The internal collection to wrap.</param>
            public ReadOnlyMaterialList(Data data)
                : base(data)
            {
            }

			/// <summary>
			/// Gets or sets the number of elements that the list can contain without resizing.
			/// </summary>
			public override int Capacity
			{
				get
				{ 
					return base.Capacity; 
				}
				set
				{
					// Every change through the wrapper throws, while reads are passed on to the
					// shared Data.
					throw new NotSupportedException("Read-only collections cannot be modified.");
				}
			}

			/// <summary>
			/// Gets a value that indicates whether the list has a fixed size.
			/// </summary>
			public override bool IsFixedSize
			{
				get
				{
					// The wrapper reports a fixed size and read-only state so that callers can
					// detect the restriction before they try a change.
					return true;
				}
			}
    
			/// <summary>
			/// Gets a value that indicates whether the list is read-only.
			/// </summary>
			public override bool IsReadOnly
			{
				get
				{
					return true;
				}
			}

			/// <summary>
			/// Gets or sets a value that determines whether this list can contain duplicate elements.
			/// </summary>
			/// <returns>true, when the list can contain duplicate elements; otherwise, false.</returns>
			public override bool IsUnique
			{
				get
				{
					return base.IsUnique;
				}
				set
				{
					// Uniqueness cannot be changed through the wrapper, but the getter reflects
					// the setting held in the shared Data.
					throw new NotSupportedException("Read-only collections cannot be modified.");
				}
			}

			/// <summary>
			/// Gets or sets the element at the specified index of the list.
			/// </summary>
			/// <param name="index">The zero-based index of the list element.</param>
			/// <returns>The element at the specified index of the list.</returns>
			public override IMaterial this[int index]
			{
				get
				{
					return base[index];
				}
				set
				{
					// Indexed reads still go through the base bounds checks; only writes are
					// rejected.
					throw new NotSupportedException("Read-only collections cannot be modified.");
				}
			}

			/// <summary>
			/// Adds the specified element to the end of the list.
			/// </summary>
			/// <param name="value">The element to add to the list.</param>
			public override int Add(IMaterial value)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Adds the elements of the specified list to the end of the list.
			/// </summary>
			/// <param name="collection">The list whose elements to add to the list.</param>
			public override void AddRange(MaterialList collection)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Adds the elements of the specified array to the end of the list.
			/// </summary>
			/// <param name="array">The array whose elements to add to the list.</param>
			public override void AddRange(IMaterial[] array)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Removes all elements from the list.
			/// </summary>
			public override void Clear()
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Creates a shallow copy of the list.
			/// </summary>
			/// <returns>A shallow copy of the list.</returns>
			public override object Clone()
			{
                // The base Clone copies the elements into a fresh Data, and that Data is
                // rewrapped, so the clone stays read-only but no longer follows changes made to
                // the source list.
                return new ReadOnlyMaterialList(((MaterialList)base.Clone())._data);
            }

			/// <summary>
			/// Inserts an element to the list at the specified index.
			/// </summary>
			/// <param name="index">The zero-based index at which <paramref name="value"/> should be inserted.</param>
			/// <param name="value">The element to insert into the list.</param>
			public override void Insert(int index, IMaterial value)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Removes the element at the specified index of the list.
			/// </summary>
			/// <param name="index">The zero-based index of the element to remove.</param>
			public override void RemoveAt(int index)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Removes a range of elements from the list.
			/// </summary>
			/// <param name="index">The zero-based index where copying from should commence.</param>
			/// <param name="count">The number of elements to remove.</param>
			public override void RemoveRange(int index, int count)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Reverses the order of the elements of the list.
			/// </summary>
			public override void Reverse()
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Reverses the order of a range of elements of the list.
			/// </summary>
			/// <param name="index">The zero-based index where reversing of the order of the elements should commence.</param>
			/// <param name="count">The number of elements to reverse.</param>
			public override void Reverse(int index, int count)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Sorts the elements in the entire list.
			/// </summary>
			public override void Sort()
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Sorts the elements in the entire list using the specified comparer.
			/// </summary>
			/// <param name="comparer">The <see cref="IComparer"/> implementation to use when comparing elements; or null object, to use the default comparer.</param>
			public override void Sort(IComparer comparer)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Sorts the elements in a range of elements in the list using the specified comparer.
			/// </summary>
			/// <param name="index">The zero-based index where sorting of the elements should commence.</param>
			/// <param name="count">The number of elements to sort.</param>
			/// <param name="comparer">The <see cref="IComparer"/> implementation to use when comparing elements; or null object to use the default comparer.</param>
			public override void Sort(int index, int count, IComparer comparer)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Sets the capacity to the actual number of elements in the list.
			/// </summary>
			public override void TrimToSize()
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}
		}
	}
}
