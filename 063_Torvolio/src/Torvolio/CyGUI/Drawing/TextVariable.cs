using System.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// A class to represent a part of the picture containing text and embedded variables.
	/// </summary>
	/// <seealso cref="TextVariableList"/>
	public abstract class TextVariable
	{
		/// <summary>
		/// The variable name used internally.
		/// </summary>
		protected string internalKey;

		/// <summary>
		/// Name for showing to the user.
		/// </summary>
		protected string localizedName;

		/// <summary>
		/// Initializes an instance.
		/// </summary>
		/// <param name="key">The variable name used internally.</param>
		/// <param name="name">Name for showing to the user.</param>
		public TextVariable(string key, string name)
		{
			internalKey = key;
			localizedName = name;
		}

		/// <summary>
		/// The variable name used internally.
		/// </summary>
		/// <value>The name as string.</value>
		public string Key => internalKey;

		/// <summary>
		/// Name for showing to the user.
		/// </summary>
		/// <value>The name as string.</value>
		public string Name => localizedName;

		/// <summary>
		/// Calculates the contents of the variable and returns it as string.
		/// </summary>
		/// <param name="args">The variable arguments.</param>
		/// <returns>The contents of the variable.</returns>
		public virtual string GetValue(TextVariableArgs args)
		{
			// By default a variable evaluates to its own key. Subclasses give the real contents.
			return internalKey;
		}
	}

	/// <summary>
	/// Base class to provide arguments to the function <see cref="TextVariable"/>.<see cref="TextVariable.GetValue"/>.
	/// </summary>
	public abstract class TextVariableArgs
	{
		/// <summary>
		/// Initializes an instance.
		/// </summary>
		public TextVariableArgs()
		{
		}
	}

	/// <summary>
	/// Collection with elements of the type <see cref="TextVariable"/>.
	/// <para>
	/// The class implements interfaces <see cref="System.Collections.IList">IList</see>
	/// and <see cref="ITextVariableList"/>.
	/// </para>
	/// </summary>
	/// <seealso cref="ITextVariableList"/>
	/// <seealso cref="TextVariable"/>
	[System.Serializable]
	public class TextVariableList : ITextVariableList, ITextVariableCollection, System.Collections.IList, System.Collections.ICollection, System.Collections.IEnumerable, System.ICloneable
	{
		#region SyncSharp Generated Code

		[NineRays.Obfuscator.NotObfuscateAttribute] private readonly TextVariableList.Data _data;

		private TextVariableList(Data data)
		{
			_data = data;
		}

		#endregion

		/// <summary>
		/// Initializes an instance with empty collection.
		/// </summary>
		public TextVariableList()
		{
			_data = new Data();
			// A new list starts with 16 slots.
			_data.Items = new TextVariable[Data.DefaultCapacity];
		}

		/// <summary>
		/// Initializes an instance with empty collection and specified initial capacity.
		/// </summary>
		/// <param name="capacity">The initial capacity of the collection.</param>
		/// <exception cref="System.ArgumentOutOfRangeException">
		/// Parameter capacity is negative.
		/// </exception>
		public TextVariableList(int capacity)
		{
			if (capacity < 0)
				throw new System.ArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
			_data = new Data();
			_data.Items = new TextVariable[capacity];
		}

		/// <summary>
		/// Initializes an instance with the same values as specified collection.
		/// </summary>
		/// <param name="collection">The initial collection of elements.</param>
		/// <exception cref="System.ArgumentNullException">
		/// Parameter collection is null.
		/// </exception>
		public TextVariableList(TextVariableList collection)
		{
			if (collection == null)
				throw new System.ArgumentNullException("collection");
			_data = new Data();
			_data.Items = new TextVariable[collection.Count];
			// The backing array is passed with the real count, so unused capacity slots are not
			// copied.
			AddRangeInternal(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Initializes an instance with the same values as specified array.
		/// </summary>
		/// <param name="array">The initial array of elements.</param>
		/// <exception cref="System.ArgumentNullException">
		/// Parameter array is null.
		/// </exception>
		public TextVariableList(TextVariable[] array)
		{
			if (array == null)
				throw new System.ArgumentNullException("array");
			_data = new Data();
			_data.Items = new TextVariable[array.Length];
			AddRangeInternal(array, array.Length);
		}

		#region ICollection properties

		/// <summary>
		/// Gets or sets the number of elements that the collection can contain.
		/// </summary>
		/// <value>
		/// The number of elements that the collection can contain.
		/// </value>
		/// <exception cref="System.ArgumentOutOfRangeException">
		/// Value is less than <see cref="ITextVariableList.Count"/>.
		/// </exception>
		public virtual int Capacity
		{
			get
			{
				return _data.Items.Length;
			}
			set
			{
				// Capacity cannot drop below Count. Setting it to 0 on an empty list gives 16
				// slots.
				if (value < _data.Count)
					throw new System.ArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");
				_data.SetCapacity(value);
			}
		}

		/// <summary>
		/// Gets the number of elements contained in the collection.
		/// </summary>
		/// <value>
		/// The number of elements contained in the collection.
		/// </value>
		public int Count
		{
			get
			{
				return _data.Count;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the collection has a fixed size.
		/// </summary>
		/// <value>
		/// <b>true</b> if the collection has a fixed size; otherwise, <b>false</b>.
		/// </value>
		public virtual bool IsFixedSize
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the collection is read-only.
		/// </summary>
		/// <value>
		/// <b>true</b> if the collection is read-only; otherwise, <b>false</b>.
		/// </value>
		public virtual bool IsReadOnly
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets a value indicating whether access to the collection is synchronized (thread-safe).
		/// </summary>
		/// <value>
		/// <b>true</b> if access to the collection is synchronized (thread-safe); otherwise, <b>false</b>.
		/// </value>
		public bool IsSynchronized
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether collection is unique.
		/// </summary>
		/// <value>
		/// <b>true</b> if collection is unique; otherwise, <b>false</b>.
		/// </value>
		/// <exception cref="System.InvalidOperationException">
		/// Setting value is true and collection contains duplicate elements.
		/// </exception>
		public virtual bool IsUnique
		{
			get
			{
				return _data.IsUnique;
			}

			set
			{
				if (value == _data.IsUnique)
					return;
				// Turning uniqueness on checks the current contents first and throws
				// InvalidOperationException if there are duplicates. Turning it off needs no
				// check.
				if (value)
					CheckUnique();
				_data.IsUnique = value;
			}
		}

		#endregion

		#region IList properties

		/// <summary>
		/// Gets or sets the element at the specified index.
		/// </summary>
		/// <value>
		/// The element at the specified index.
		/// </value>
		/// <exception cref="System.ArgumentOutOfRangeException">
		/// Index is not a valid index in <see cref="TextVariableList"/>.
		/// </exception>
		/// <remarks>
		/// <para>
		/// If setting value is not null and collection is unique,
		/// performs check for equality of value and elements with other indexes.
		/// </para>
		/// </remarks>
		/// <exception cref="System.NotSupportedException">
		/// Collection is unique and check for equality
		/// detect another index with the same value.
		/// </exception>
		public virtual TextVariable this[int index]
		{
			get
			{
				if (index < 0)
					throw new System.ArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
				if (index >= _data.Count)
					throw new System.ArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
				return _data.Items[index];
			}
			set
			{
				if (index < 0)
					throw new System.ArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
				if (index >= _data.Count)
					throw new System.ArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
				// The value may equal the item it replaces at the same index, and that is not
				// counted as a duplicate.
				if (_data.IsUnique)
					CheckUnique(value, index);
				_data.Items[index] = value;
			}
		}

		object System.Collections.IList.this[int index]
		{
			get
			{
				return this[index];
			}

			set
			{
				this[index] = (TextVariable)value;
			}
		}

		#endregion

		#region ICollection methods

		/// <summary>
		/// Gets an object that can be used to synchronize access to the collection.
		/// </summary>
		/// <value>
		/// An object that can be used to synchronize access to the collection.
		/// </value>
		public object SyncRoot
		{
			get
			{
				// The shared Data object serves as the lock, so the list and any read-only wrapper
				// over it lock on the same object.
				return _data;
			}
		}

		#endregion

		#region IList methods

		/// <summary>
		/// Adds an element to the collection.
		/// </summary>
		/// <param name="value">The element to add.</param>
		/// <returns>Index of added element.</returns>
		/// <exception cref="System.NotSupportedException">
		/// Collection is unique and check for equality
		/// detect another index with the same value.
		/// </exception>
		public virtual int Add(TextVariable value)
		{
			if (_data.IsUnique)
				CheckUnique(value);
			int count = _data.Count;
			if (count == _data.Items.Length)
				_data.EnsureCapacity(count + 1);
			_data.Items[count] = value;
			// The index of the new item is the count before the increment.
			return _data.Count++;
		}

		int System.Collections.IList.Add(object value)
		{
			return this.Add((TextVariable)value);
		}

		/// <summary>
		/// Adds specified collection of elements of the type <see cref="TextVariableList"/> to this collection.
		/// </summary>
		/// <param name="collection">The collection of elements to add.</param>
		/// <exception cref="System.ArgumentNullException">
		/// Parameter collection is null.
		/// </exception>
		/// <exception cref="System.NotSupportedException">
		/// Collection is unique and an element of parameter collection is already in collection.
		/// </exception>
		public virtual void AddRange(TextVariableList collection)
		{
			if (collection == null)
				throw new System.ArgumentNullException("collection");
			AddRangeInternal(collection._data.Items, collection.Count);
		}

		/// <summary>
		/// Adds specified array of elements of the type <see cref="TextVariable"/> to this collection.
		/// </summary>
		/// <param name="array">The array of elements to add.</param>
		/// <exception cref="System.ArgumentNullException">
		/// Parameter collection is null.
		/// </exception>
		/// <exception cref="System.NotSupportedException">
		/// Collection is unique and an element of parameter array is already in collection.
		/// </exception>
		public virtual void AddRange(TextVariable[] array)
		{
			if (array == null)
				throw new System.ArgumentNullException("array");
			AddRangeInternal(array, array.Length);
		}

		/// <summary>
		/// Searches all collection or a range of elements in the collection
		/// for a specified element using the specified comparer and returns the index of the element.
		/// </summary>
		/// <param name="value">
		/// The element to search for.
		/// The value can be null for reference types.
		/// </param>
		/// <param name="comparer">
		/// <para>
		/// The <see cref="System.Collections.IComparer"/> implementation to use when comparing elements;
		/// or <b>null</b> to use the default comparer that is the <see cref="System.Collections.Comparer.Default"/> property.</para>
		/// </param>
		/// <returns>
		/// The zero-based index of value, if value is found;
		/// otherwise, a negative number that is the bitwise complement of (index of the next element that is later than item).
		/// </returns>
		/// <exception cref="System.ArgumentException">Value is not null and comparer is null.</exception>
		/// <exception cref="System.InvalidOperationException">
		/// Comparer is null and default comparer failed to find IComparer or IComparable interface.
		/// </exception>
		public int BinarySearch(TextVariable value, System.Collections.IComparer comparer)
		{
			// Only the used part of the array is searched. The result is meaningful only if the
			// list is sorted by the same comparer.
			return System.Array.BinarySearch(
				_data.Items,
				0,
				_data.Count,
				value,
				comparer);
		}

		/// <summary>
		/// Searches a range of elements in the sorted collection
		/// for a specified element using the specified comparer and returns the index of the element.
		/// </summary>
		/// <param name="index">The starting index of the range to search.</param>
		/// <param name="count">The length of the range to search.</param>
		/// <param name="value">
		/// The element to search for.
		/// The value can be null for reference types.
		/// </param>
		/// <param name="comparer">
		/// <para>
		/// The <see cref="System.Collections.IComparer"/> implementation to use when comparing elements;
		/// or <b>null</b> to use the default comparer that is the <see cref="System.Collections.Comparer.Default"/> property.</para>
		/// </param>
		/// <returns>
		/// The zero-based index of value, if value is found;
		/// otherwise, a negative number that is the bitwise complement of (index of the next element that is later than item).
		/// </returns>
		/// <exception cref="System.ArgumentOutOfRangeException">
		/// Index or count is negative.
		/// </exception>
		/// <exception cref="System.ArgumentException">
		/// Index and count do not denote valid range of collection elements, or
		/// value is not null and comparer is null.
		/// </exception>
		/// <exception cref="System.InvalidOperationException">
		/// Comparer is null and default comparer failed to find IComparer or IComparable interface.
		/// </exception>
		public int BinarySearch(int index, int count, TextVariable value, System.Collections.IComparer comparer)
		{
			if (index < 0)
				throw new System.ArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new System.ArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			// The range must lie inside the used items. For example, index 2 and count 3 need
			// Count to be at least 5.
			if (index + count > _data.Count)
				throw new System.ArgumentException("Arguments denote invalid range of elements.");
			return System.Array.BinarySearch(
				_data.Items,
				index,
				count,
				value,
				comparer);
		}

		/// <summary>
		/// Removes all elements from the collection.
		/// </summary>
		public virtual void Clear()
		{
			if (_data.Count == 0)
				return;
			// Only the used slots are cleared, which releases the references. Capacity stays the
			// same.
			System.Array.Clear(_data.Items, 0, _data.Count);
			_data.Count = 0;
		}

		/// <summary>
		/// Creates a shallow copy of the collection.
		/// </summary>
		/// <returns>A shallow copy of the collection.</returns>
		public virtual object Clone()
		{
			// The copy shares the same element references. The capacity is exactly Count, and the
			// unique flag is kept.
			TextVariableList list = new TextVariableList(_data.Count);
			System.Array.Copy(_data.Items, 0, list._data.Items, 0, _data.Count);
			list._data.Count = _data.Count;
			list._data.IsUnique = _data.IsUnique;
			return list;
		}

		/// <summary>
		/// Determines whether an element is in the collection.
		/// </summary>
		/// <param name="value">
		/// The element to locate in the collection.
		/// The value can be null for reference types.
		/// </param>
		/// <returns><b>True</b> if the value is found in the collection, otherwise <b>false</b>.</returns>
		public bool Contains(TextVariable value)
		{
			return (IndexOf(value) >= 0);
		}

		bool System.Collections.IList.Contains(object value)
		{
			return this.Contains((TextVariable)value);
		}

		/// <summary>
		/// Copies whole collection to one-dimensional, zero-based array instance
		/// starting with zero index of target array.
		/// </summary>
		/// <param name="array">One-dimensional, zero-based array that is the destination of the elements copied from collection.</param>
		/// <exception cref="System.ArgumentNullException">Array is null.</exception>
		/// <exception cref="System.ArgumentException">
		/// Array is multidimensional, or the target array is too small to hold all elements.
		/// </exception>
		public void CopyTo(TextVariable[] array)
		{
			((System.Collections.ICollection)this).CopyTo(array, 0);
		}

		/// <summary>
		/// Copies whole collection to one-dimensional, zero-based array instance
		/// starting with specified index of target array.
		/// </summary>
		/// <param name="array">One-dimensional, zero-based array that is the destination of the elements copied from collection.</param>
		/// <param name="arrayIndex">Zero-based index in array at which copying begins.</param>
		/// <exception cref="System.ArgumentNullException">Array is null.</exception>
		/// <exception cref="System.ArgumentOutOfRangeException">arrayIndex is negative.</exception>
		/// <exception cref="System.ArgumentException">
		/// Array is multidimensional, arrayIndex is greater than or equal to the array length, or
		/// the array section from arrayIndex to the end of array is too small to hold all elements.
		/// </exception>
		public void CopyTo(TextVariable[] array, int arrayIndex)
		{
			((System.Collections.ICollection)this).CopyTo(array, arrayIndex);
		}

		void System.Collections.ICollection.CopyTo(System.Array array, int arrayIndex)
		{
			_data.CheckTargetArray(array, arrayIndex);
			System.Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
		}

		/// <summary>
		/// Returns an enumerator that can iterate through the collection.
		/// </summary>
		/// <returns>An enumerator that can iterate through the collection.</returns>
		public ITextVariableEnumerator GetEnumerator()
		{
			return new Enumerator(_data);
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return (System.Collections.IEnumerator)this.GetEnumerator();
		}

		/// <summary>
		/// Returns the index of first occurrence of value in the collection.
		/// </summary>
		/// <param name="value">
		/// The element to locate in the collection.
		/// The value can be null for reference types.
		/// </param>
		/// <returns>An index of element, or -1 if not found.</returns>
		public int IndexOf(TextVariable value)
		{
			int count = _data.Count;
			TextVariable[] items = _data.Items;
			if (value == null)
			{
				for (int index = 0; index < count; index++)
				{
					if (items[index] == null)
						return index;
				}
				return -1;
			}
			for (int index = 0; index < count; index++)
			{
				// Non-null values are matched by reference only, so two distinct variables with
				// the same key are not duplicates. Uniqueness checks, Contains and Remove all rely
				// on this.
				if (ReferenceEquals(value, items[index]))
					return index;
			}
			return -1;
		}

		int System.Collections.IList.IndexOf(object value)
		{
			return this.IndexOf((TextVariable)value);
		}

		/// <summary>
		/// Inserts an element into the collection at the specified index.
		/// </summary>
		/// <param name="index">The index of new element.</param>
		/// <param name="value">The element to add.</param>
		/// <exception cref="System.ArgumentOutOfRangeException">
		/// Index is not valid index for newly inserted element.
		/// </exception>
		/// <exception cref="System.NotSupportedException">
		/// Collection is unique and check for equality
		/// detect another index with the same value.
		/// </exception>
		public virtual void Insert(int index, TextVariable value)
		{
			int count = _data.Count;
			if (index < 0)
				throw new System.ArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (index > count)
				throw new System.ArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");
			if (_data.IsUnique)
				CheckUnique(value);
			// Capacity is made sufficient before the shift, because the copy needs one spare slot.
			if (count == _data.Items.Length)
				_data.EnsureCapacity(count + 1);
			// Items from index onward move one slot to the right. Inserting at Count simply
			// appends.
			if (index < count)
				System.Array.Copy(_data.Items, index, _data.Items, index + 1, count - index);
			_data.Items[index] = value;
			_data.Count++;
		}

		void System.Collections.IList.Insert(int index, object value)
		{
			this.Insert(index, (TextVariable)value);
		}

		/// <summary>
		/// Returns read-only instance of <see cref="TextVariableList"/>
		/// that wraps the specified collection.
		/// </summary>
		/// <param name="collection">The collection to wrap.</param>
		/// <returns>Wrapped collection.</returns>
		/// <exception cref="System.ArgumentNullException">Parameter collection is null.</exception>
		public static TextVariableList ReadOnly(TextVariableList collection)
		{
			if (collection == null)
				throw new System.ArgumentNullException("collection");
			// The wrapper shares the same Data as the source list, so later changes to the source
			// show through it.
			return new ReadOnlyTextVariableList(collection._data);
		}

		/// <summary>
		/// Removes the first occurrence of the specified element from the collection.
		/// </summary>
		/// <param name="value">
		/// The element to remove.
		/// The value can be null for reference types.
		/// </param>
		public void Remove(TextVariable value)
		{
			int index = this.IndexOf(value);
			if (index >= 0)
				this.RemoveAt(index);
		}

		void System.Collections.IList.Remove(object value)
		{
			this.Remove((TextVariable)value);
		}

		/// <summary>
		/// Removes the element at the specified index from the collection.
		/// </summary>
		/// <param name="index">The index of the element to remove.</param>
		/// <exception cref="System.ArgumentOutOfRangeException">
		/// Index is not a valid index in <see cref="TextVariableList"/>.
		/// </exception>
		public virtual void RemoveAt(int index)
		{
			if (index < 0)
				throw new System.ArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (index >= _data.Count)
				throw new System.ArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
			// Count is lowered first, so size is the new count and also the slot of the last old
			// item. That slot is cleared to drop its reference.
			int size = --_data.Count;
			TextVariable[] items = _data.Items;
			if (index < size)
				System.Array.Copy(items, index + 1, items, index, size - index);
			items[size] = null;
		}

		/// <summary>
		/// Removes a range of elements from the collection.
		/// </summary>
		/// <param name="index">The zero-based starting index of the range of elements to remove.</param>
		/// <param name="count">The number of elements to remove.</param>
		/// <exception cref="System.ArgumentOutOfRangeException">
		/// Index or count is negative.
		/// </exception>
		/// <exception cref="System.ArgumentException">
		/// Index and count do not denote a valid range of elements in the collection.
		/// </exception>
		public virtual void RemoveRange(int index, int count)
		{
			if (index < 0)
				throw new System.ArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new System.ArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if (index + count > _data.Count)
				throw new System.ArgumentException("Arguments denote invalid range of elements.");
			if (count == 0)
				return;
			// The tail is moved down over the gap, and the freed slots at the end are cleared so
			// that they hold no references.
			_data.Count -= count;
			if (index < _data.Count)
				System.Array.Copy(_data.Items, index + count, _data.Items, index, _data.Count - index);
			System.Array.Clear(_data.Items, _data.Count, count);
		}

		/// <summary>
		/// Reverses the order of the elements in the collection.
		/// </summary>
		public virtual void Reverse()
		{
			if (_data.Count > 1)
				System.Array.Reverse(_data.Items, 0, _data.Count);
		}

		/// <summary>
		/// Reverses the order of a range of elements in the collection.
		/// </summary>
		/// <param name="index">Index define begin of the range to reverse.</param>
		/// <param name="count">Count define length of the range to reverse.</param>
		/// <exception cref="System.ArgumentOutOfRangeException">
		/// Index or count is negative.
		/// </exception>
		/// <exception cref="System.ArgumentException">
		/// Index and count do not denote a valid range of elements in the collection.
		/// </exception>
		public virtual void Reverse(int index, int count)
		{
			if (index < 0)
				throw new System.ArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new System.ArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if (index + count > _data.Count)
				throw new System.ArgumentException("Arguments denote invalid range of elements.");
			// A range of 0 or 1 items is left untouched.
			if (count > 1 && _data.Count > 1)
				System.Array.Reverse(_data.Items, index, count);
		}

		/// <summary>
		/// Sorts the elements in the entire collection using the default comparer.
		/// </summary>
		/// <exception cref="System.InvalidOperationException">
		/// Collection is not empty, and the default comparer cannot find IComparer, or IComparer on any element.
		/// </exception>
		public virtual void Sort()
		{
			if (_data.Count > 1)
				System.Array.Sort<TextVariable>(_data.Items, 0, _data.Count);
		}

		/// <summary>
		/// Sorts the elements in the entire collection using the specified comparer.
		/// </summary>
		/// <param name="comparer">
		/// The System.Collections.IComparer implementation to use when comparing elements,
		/// or <b>null</b> to use the default comparer that is the <see cref="System.Collections.Comparer.Default"/> property.
		/// </param>
		/// <exception cref="System.InvalidOperationException">
		/// Comparer is null, collection is not empty, and the default comparer
		/// cannot find IComparer, or IComparer on any element.
		/// </exception>
		/// <exception cref="System.ArgumentException">
		/// Comparer is not null, collection is not empty, and the implementation of comparer
		/// caused an error during the second or later invocation of sort.
		/// </exception>
		public virtual void Sort(System.Collections.IComparer comparer)
		{
			if (_data.Count > 1)
				System.Array.Sort(_data.Items, 0, _data.Count, comparer);
		}

		/// <summary>
		/// Sorts the elements in a range of elements in collection using the specified comparer.
		/// </summary>
		/// <param name="index">The zero-based starting index of the range to sort.</param>
		/// <param name="count">The length of the range to sort.</param>
		/// <param name="comparer">
		/// The System.Collections.IComparer implementation to use when comparing elements,
		/// or null to use the default comparer that is the <see cref="System.Collections.Comparer.Default"/> property.
		/// </param>
		/// <exception cref="System.ArgumentOutOfRangeException">
		/// Index or count is negative.
		/// </exception>
		/// <exception cref="System.ArgumentException">
		/// Index and count do not denote valid range of collection elements.
		/// <para>
		/// Comparer is not null, and the implementation of comparer caused an error during the sort.</para>
		/// </exception>
		/// <exception cref="System.InvalidOperationException">
		/// Comparer is null, collection is not empty, and the default comparer
		/// cannot find IComparer, or IComparer on any element.
		/// </exception>
		public virtual void Sort(int index, int count, System.Collections.IComparer comparer)
		{
			if (index < 0)
				throw new System.ArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new System.ArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if (index + count > _data.Count)
				throw new System.ArgumentException("Arguments denote invalid range of elements.");
			if (count > 1 && _data.Count > 1)
				System.Array.Sort(_data.Items, index, count, comparer);
		}

		/// <summary>
		/// Returns newly allocated one-dimensional, zero-based array containing whole collection.
		/// </summary>
		/// <returns>New array that contains collection.</returns>
		public TextVariable[] ToArray()
		{
			TextVariable[] values = new TextVariable[_data.Count];
			// The result is exactly Count long, with no spare capacity slots.
			System.Array.Copy(_data.Items, values, _data.Count);
			return values;
		}

		/// <summary>
		/// Remove unused capacity in the collection.
		/// </summary>
		/// <remarks>
		/// The method <b>TrimToSize()</b> sets the value of the <see cref="ITextVariableList.Capacity"/> property to the value
		/// of the <see cref="ITextVariableList.Count"/> property.
		/// </remarks>
		public virtual void TrimToSize()
		{
			_data.SetCapacity(_data.Count);
		}

		#endregion

		#region private methods

		private void AddRangeInternal(TextVariable[] collection, int collectionCount)
		{
			if (collectionCount == 0)
				return;
			if (_data.IsUnique)
			{
				// Items are checked against the existing contents and against the items before
				// them in the range. Only the first collectionCount slots are checked, so the
				// unused slots of a list's backing array are skipped.
				for (int i = 0; i < collectionCount; i++)
				{
					CheckUnique(collection[i]);
					if (System.Array.IndexOf(collection, collection[i], 0, i) >= 0)
						throw new System.NotSupportedException("Unique collections cannot contain duplicate elements.");
				}
			}
			// Capacity grows once for the whole range and not per item.
			if (_data.Count + collectionCount > _data.Items.Length)
				_data.EnsureCapacity(_data.Count + collectionCount);
			System.Array.Copy(collection, 0, _data.Items, _data.Count, collectionCount);
			_data.Count += collectionCount;
		}

		private void CheckUnique()
		{
			TextVariable[] items = _data.Items;
			// For each element from the end, an earlier index from IndexOf means that same
			// reference occurs earlier as well. The check runs in O(n²).
			for (int t = _data.Count - 1; t > 0; t--)
			{
				if (IndexOf(items[t]) < t)
				{
					throw new System.InvalidOperationException("Collection cannot contain duplicate elements.");
				}
			}
		}

		private void CheckUnique(TextVariable item)
		{
			if (IndexOf(item) >= 0)
			{
				throw new System.NotSupportedException("Unique collections cannot contain duplicate elements.");
			}
		}

		private void CheckUnique(TextVariable item, int index)
		{
			int i = IndexOf(item);
			if (i >= 0 && i != index)
			{
				throw new System.NotSupportedException("Unique collections cannot contain duplicate elements.");
			}
		}

		#endregion

		#region SyncSharp Generated Code

		[System.Serializable]
		[NineRays.Obfuscator.NotObfuscateAttribute]
		private sealed class Data
		{
			[NineRays.Obfuscator.NotObfuscateAttribute] public const int DefaultCapacity = 16;
			[NineRays.Obfuscator.NotObfuscateAttribute] public TextVariable[] Items;
			[NineRays.Obfuscator.NotObfuscateAttribute] public int Count;
			[NineRays.Obfuscator.NotObfuscateAttribute] public bool IsUnique;

			public void CheckTargetArray(System.Array array, int arrayIndex)
			{
				if (array == null)
					throw new System.ArgumentNullException("array");
				if (array.Rank > 1)
					throw new System.ArgumentException("Argument cannot be multidimensional.", "array");
				// An empty collection copied at index 0 is accepted even into an empty array,
				// which the index check below would otherwise reject.
				if (arrayIndex == 0 && Count == 0)
					return;
				if (arrayIndex < 0)
					throw new System.ArgumentOutOfRangeException("arrayIndex", arrayIndex, "Argument cannot be negative.");
				if (arrayIndex >= array.Length)
					throw new System.ArgumentException("Argument must be less than array length.", "arrayIndex");
				// The target must have room for Count items from arrayIndex. With 3 items and an
				// array of length 5, arrayIndex can be at most 2.
				if (Count > array.Length - arrayIndex)
					throw new System.ArgumentException("Argument section must be large enough for collection.", "array");
			}

			public void EnsureCapacity(int minimum)
			{
				// Capacity doubles, or starts at 16 when it is empty, and never ends up below the
				// requested minimum. For example, 16 elements plus one added gives 32, and 16 plus
				// 40 added gives 56.
				int capacity = (Items.Length == 0 ? DefaultCapacity : Items.Length * 2);
				if (capacity < minimum)
					capacity = minimum;
				SetCapacity(capacity);
			}

			public void SetCapacity(int capacity)
			{
				if (capacity == Items.Length)
					return;
				// A requested capacity of 0 yields a 16-slot array, so TrimToSize on an empty list
				// never leaves a zero-length array.
				if (capacity == 0)
				{
					Items = new TextVariable[DefaultCapacity];
					return;
				}
				TextVariable[] items = new TextVariable[capacity];
				// Only the first Count items are carried over. Callers make sure the capacity is
				// not below Count.
				System.Array.Copy(Items, items, Count);
				Items = items;
			}
		}

		[System.Serializable]
		private sealed class Enumerator : ITextVariableEnumerator, System.Collections.IEnumerator
		{
			private readonly Data _data;
			private int _version;
			private int _index;

			internal Enumerator(Data data)
			{
				_data = data;
				// _version holds the item count at creation. It is not a modification counter.
				_version = data.Count;
				_index = -1;
			}

			public TextVariable Current
			{
				get
				{
					if (_index < 0 || _index >= _data.Count)
						throw new System.InvalidOperationException("Enumerator is not on a collection element.");
					return _data.Items[_index];
				}
			}

			object System.Collections.IEnumerator.Current
			{
				get
				{
					return this.Current;
				}
			}

			public bool MoveNext()
			{
				if (_version != _data.Count)
					throw new System.InvalidOperationException("Enumerator invalidated by modification to collection.");
				// The snapshot count taken at the start bounds the walk. Only changes in Count are
				// noticed, so replacing, sorting or reversing elements while enumerating is not
				// detected.
				return (++_index < _version);
			}

			public void Reset()
			{
				this._version = _data.Count;
				this._index = -1;
			}
		}

		private sealed class ReadOnlyTextVariableList : TextVariableList
		{
			public ReadOnlyTextVariableList(Data data)
				: base(data)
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

			public override TextVariable this[int index]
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

			public override int Add(TextVariable value)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void AddRange(TextVariableList collection)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void AddRange(TextVariable[] array)
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void Clear()
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}

			public override object Clone()
			{
				// The clone gets a separate copy of the data and is read-only again.
				return new ReadOnlyTextVariableList(((TextVariableList)base.Clone())._data);
			}

			public override void Insert(int index, TextVariable value)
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

			public override void TrimToSize()
			{
				throw new System.NotSupportedException("Read-only collections cannot be modified.");
			}
		}

		#endregion
	}
}
