using System;
using System.Collections;

using Torvolio.PrilaZo;

using NineRays.Obfuscator;

namespace Torvolio.CaltaRa.Elements.Roof
{
  /// <summary>
  /// Represents a strongly typed list of <see cref="RoofSection"/>s that can be accessed by index.
  /// </summary>
  [Serializable]
  public class RoofSectionList : IRoofSectionList, IList, ICloneable
  {
    #region constructors and destructors

    /// <summary>
    /// Initializes a new instance of the <see cref="RoofSectionList"/> class.
    /// </summary>
    public RoofSectionList()
    {
      // Start with DefaultCapacity (16) slots, so the first 16 adds need no reallocation.
      _data = new Data();
      _data.Items = new RoofSection[Data.DefaultCapacity];
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="RoofSectionList"/> class.
    /// </summary>
    /// <param name="capacity">The value of the initial capacity.</param>
    public RoofSectionList(int capacity)
    {
      // A capacity of zero is allowed; the first add then grows the array to DefaultCapacity
      // through EnsureCapacity.
      if (capacity < 0) {
        throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
      }
      _data = new Data();
      _data.Items = new RoofSection[capacity];
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="RoofSectionList"/> class.
    /// </summary>
    /// <param name="collection">The <see cref="RoofSectionList"/> whose elements are copied to the new collection.</param>
    public RoofSectionList(RoofSectionList collection)
    {
      if (collection == null) {
        throw new BaseArgumentNullException("collection");
      }
      _data = new Data();
      // Size the array to exactly the source count. An empty source gives a zero-length array,
      // which EnsureCapacity later replaces with DefaultCapacity slots.
      _data.Items = new RoofSection[collection.Count];
      // Only the first Count slots of the source are copied, because its backing array can hold
      // unused trailing slots. The new list starts with IsUnique false, so no duplicate check runs
      // here.
      AddRangeInternal(collection._data.Items, collection.Count);
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="RoofSectionList"/> class
    /// containing elements copied from an array.
    /// </summary>
    /// <param name="array">
    /// The array whose elements are copied to the new list.
    /// </param>
    public RoofSectionList(RoofSection[] array)
    {
      if (array == null) {
        throw new BaseArgumentNullException("array");
      }
      _data = new Data();
      _data.Items = new RoofSection[array.Length];
      // IsUnique is false in a new instance, so duplicates and nulls in the array are copied as
      // they are.
      AddRangeInternal(array, array.Length);
    }

    /// <summary>
    /// Used only by the read-only wrapper. It shares the given Data instead of copying it, so later
    /// changes to the wrapped list are seen through the wrapper.
    /// </summary>
    private RoofSectionList(Data data)
    {
      _data = data;
    }

    #endregion

    #region properties

    /// <summary>
    /// Gets or sets the capacity of the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <value>
    /// The number of elements that the <see cref="RoofSectionList"/> can contain.
    /// </value>
    public virtual int Capacity
    {
      get { return _data.Items.Length; }
      set
      {
        // Shrinking below Count would drop elements, so it is refused. Equal to Count is allowed.
        if (value < _data.Count) {
          throw new BaseArgumentOutOfRangeException(
            "Capacity", value, "Value cannot be less than Count.");
        }
        // Setting the capacity to 0 on an empty list does not leave a zero-length array:
        // SetCapacity allocates DefaultCapacity slots instead.
        _data.SetCapacity(value);
      }
    }

    /// <summary>
    /// Gets the number of elements contained in the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <value>
    /// The number of elements contained in the <see cref="RoofSectionList"/>.
    /// </value>
    public int Count
    {
      get { return _data.Count; }
    }

    /// <summary>
    /// Gets a value indicating whether the <see cref="RoofSectionList"/> has a fixed size.
    /// </summary>
    /// <value>
    /// <para>
    /// <see langword="true"/> if the <see cref="RoofSectionList"/> has a fixed size.
    /// </para>
    /// <para>
    /// <see langword="false"/> otherwise.
    /// </para>
    /// </value>
    public virtual bool IsFixedSize
    {
      get { return false; }
    }

    /// <summary>
    /// Gets a value indicating whether the <see cref="RoofSectionList"/> is read-only.
    /// </summary>
    /// <value>
    /// <para>
    /// <see langword="true"/> if the <see cref="RoofSectionList"/> is read-only.
    /// </para>
    /// <para>
    /// <see langword="false"/> otherwise.
    /// </para>
    /// </value>
    public virtual bool IsReadOnly
    {
      get { return false; }
    }

    /// <summary>
    /// Gets a value indicating whether access to the <see cref="RoofSectionList"/> is synchronized (thread safe).
    /// </summary>
    /// <value>
    /// <para>
    /// <see langword="true"/> if access to the <see cref="RoofSectionList"/> is synchronized (thread safe).
    /// </para>
    /// <para>
    /// <see langword="false"/> otherwise.
    /// </para>
    /// </value>
    public bool IsSynchronized
    {
      get { return false; }
    }

    /// <summary>
    /// Gets or sets a value indicating whether the <see cref="RoofSectionList"/> is unique (containing no duplicate elements).
    /// </summary>
    /// <value>
    /// <para>
    /// <see langword="true"/> to enforce element uniqueness.
    /// </para>
    /// <para>
    /// <see langword="false"/> otherwise.
    /// </para>
    /// </value>
    public virtual bool IsUnique
    {
      get { return _data.IsUnique; }
      set
      {
        // Turning uniqueness on for a list that already holds it skips the O(n²) duplicate scan.
        if (value == _data.IsUnique) {
          return;
        }
        if (value) {
          // Validate before setting the flag. If a duplicate is found, the exception leaves
          // IsUnique false and the list unchanged.
          ValidateArray();
        }
        _data.IsUnique = value;
      }
    }

    /// <summary>
    /// Gets or sets the element at the specified index.
    /// </summary>
    /// <param name="index">
    /// The index of the element to get or set.
    /// </param>
    /// <value>
    /// The element at the specified index.
    /// </value>
    public virtual RoofSection this[int index]
    {
      get
      {
        if (index < 0) {
          throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
        }
        if (index >= _data.Count) {
          throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
        }
        return _data.Items[index];
      }
      set
      {
        if (index < 0) {
          throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
        }
        if (index >= _data.Count) {
          throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
        }
        // Pass the target index so that storing the same element back into its own slot is not
        // reported as a duplicate.
        if (_data.IsUnique) {
          ValidateElement(value, index);
        }
        _data.Items[index] = value;
      }
    }

    /// <summary>
    /// Gets or sets the element at the specified index.
    /// Read-write.
    /// </summary>
    /// <param name="index">
    /// The index of the element to get or set.
    /// </param>
    /// <value>
    /// The element at the specified index.
    /// </value>
    object IList.this[int index]
    {
      get { return this[index]; }
      // A value of the wrong type throws InvalidCastException from the cast. A null is passed on
      // unchanged.
      set { this[index] = (RoofSection)value; }
    }

    /// <summary>
    /// Gets an object that can be used to synchronize access to the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <value>
    /// An object that can be used to synchronize access to the <see cref="RoofSectionList"/>.
    /// </value>
    public object SyncRoot
    {
      // The wrapper returned by ReadOnly shares this Data, so both objects hand out the same lock
      // object.
      get { return _data; }
    }

    #endregion

    #region methods

    /// <summary>
    /// Adds an element to the end of the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="value">
    /// The element to be added to the end of the <see cref="RoofSectionList"/>.
    /// </param>
    /// <returns>
    /// The index at which the new element was inserted.
    /// </returns>
    public virtual int Add(RoofSection value)
    {
      // The duplicate check runs before any growth, so a rejected add leaves both Count and
      // capacity unchanged.
      if (_data.IsUnique) {
        ValidateElement(value);
      }
      var index = _data.Count;
      // Grow only when full. For example, with 16 items in 16 slots, EnsureCapacity(17) doubles
      // the array to 32.
      if (index == _data.Items.Length) {
        _data.EnsureCapacity(index + 1);
      }
      _data.Items[index] = value;
      // The postfix increment returns the old Count, which is the index just written.
      return _data.Count++;
    }

    /// <summary>
    /// Adds an element to the end of the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="value">
    /// The element to be added to the end of the <see cref="RoofSectionList"/>.
    /// </param>
    int IList.Add(object value)
    {
      return Add((RoofSection)value);
    }

    /// <summary>
    /// Adds the elements of <see cref="RoofSectionList"/> collection to the end of the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="collection">
    /// The <see cref="RoofSectionList"/> whose elements are to be added to the end of the <see cref="RoofSectionList"/>.
    /// </param>
    public virtual void AddRange(RoofSectionList collection)
    {
      if (collection == null) {
        throw new BaseArgumentNullException("collection");
      }
      AddRangeInternal(collection._data.Items, collection.Count);
    }

    /// <summary>
    /// Adds the elements of a <see cref="RoofSection"/> array to the end of the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="array">
    /// The array whose elements are to be added to the end of the <see cref="RoofSectionList"/>.
    /// </param>
    public virtual void AddRange(RoofSection[] array)
    {
      if (array == null) {
        throw new BaseArgumentNullException("array");
      }
      AddRangeInternal(array, array.Length);
    }

    /// <summary>
    /// Searches a range of elements in the sorted <see cref="RoofSectionList"/> for an element
    /// using the specified comparer and returns the zero-based index of the element.
    /// </summary>
    /// <param name="value">
    /// The object to locate. Can be null.
    /// </param>
    /// <param name="comparer">
    /// The <see cref="IComparer"/> implementation to use when comparing elements,
    /// or null to use the default comparer.
    /// </param>
    /// <returns>
    /// The zero-based index of the element, if item is found; otherwise,
    /// a negative number that is the bitwise complement of the index
    /// of the next element that is larger than item or,
    /// if there is no larger element, the bitwise complement of <see cref="Count"/>.
    /// </returns>
    public int BinarySearch(RoofSection value, IComparer comparer)
    {
      // Only the first Count slots are searched, and they must already be sorted by the same
      // comparer, or the result has no meaning.
      return Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
    }

    /// <summary>
    /// Searches a range of elements in the sorted <see cref="RoofSectionList"/> for an element
    /// using the specified comparer and returns the zero-based index of the element.
    /// </summary>
    /// <param name="index">
    /// The zero-based starting index of the range to search.
    /// </param>
    /// <param name="count">
    /// The length of the range.
    /// </param>
    /// <param name="value">
    /// The object to locate. Can be null.
    /// </param>
    /// <param name="comparer">
    /// The <see cref="IComparer"/> implementation to use when comparing elements,
    /// or null to use the default comparer.
    /// </param>
    /// <returns>
    /// The zero-based index of the element, if item is found; otherwise,
    /// a negative number that is the bitwise complement of the index
    /// of the next element that is larger than item or,
    /// if there is no larger element, the bitwise complement of <see cref="Count"/>.
    /// </returns>
    public int BinarySearch(int index, int count, RoofSection value, IComparer comparer)
    {
      if (index < 0) {
        throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
      }
      if (count < 0) {
        throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
      }
      // For example, with Count 5, index 3 and count 3 is refused because 3 + 3 > 5.
      if (index + count > _data.Count) {
        throw new BaseArgumentException("Arguments denote invalid range of elements.");
      }
      return Array.BinarySearch(_data.Items, index, count, value, comparer);
    }

    /// <summary>
    /// Removes all elements from the <see cref="RoofSectionList"/>.
    /// </summary>
    public virtual void Clear()
    {
      if (_data.Count == 0) {
        return;
      }
      // Clear only the used slots so the list holds no references to removed elements. Capacity is
      // kept.
      Array.Clear(_data.Items, 0, _data.Count);
      _data.Count = 0;
    }

    /// <summary>
    /// Creates a shallow copy of the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <returns>
    /// A shallow copy of the <see cref="RoofSectionList"/>.
    /// </returns>
    public virtual object Clone()
    {
      // New capacity equals Count. When Count is 0 this makes a zero-length array, which grows to
      // DefaultCapacity on the first add.
      var collection = new RoofSectionList(_data.Count);
      Array.Copy(_data.Items, 0, collection._data.Items, 0, _data.Count);
      collection._data.Count = _data.Count;
      // Uniqueness is carried over here, unlike in Copy. The elements are shared with the source,
      // not cloned.
      collection._data.IsUnique = _data.IsUnique;
      return collection;
    }

    /// <summary>
    /// Determines whether an element is in the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="value">
    /// The element to locate in the <see cref="RoofSectionList"/>.
    /// </param>
    /// <returns>
    /// <para>
    /// <see langword="true"/> if <paramref name="value"/> is found in the <see cref="RoofSectionList"/>.
    /// </para>
    /// <para>
    /// <see langword="false"/> otherwise.
    /// </para>
    /// </returns>
    public bool Contains(RoofSection value)
    {
      return IndexOf(value) >= 0;
    }

    /// <summary>
    /// Determines whether an element is in the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="value">
    /// The element to locate in the <see cref="RoofSectionList"/>.
    /// </param>
    /// <returns>
    /// <para>
    /// <see langword="true"/> if <paramref name="value"/> is found in the <see cref="RoofSectionList"/>.
    /// </para>
    /// <para>
    /// <see langword="false"/> otherwise.
    /// </para>
    /// </returns>
    bool IList.Contains(object value)
    {
      return Contains((RoofSection)value);
    }

    /// <summary>
    /// Gets a deep copy of the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <returns>
    /// A deep copy of the <see cref="RoofSectionList"/>.
    /// </returns>
    public RoofSectionList Copy()
    {
      var count = _data.Count;
      var list = new RoofSectionList(count);
      var srcItems = _data.Items;
      var dstItems = list._data.Items;
      for (int index = 0; index < count; ++index) {
        // Null slots stay null in the copy instead of being cloned.
        if (srcItems[index] != null) {
          dstItems[index] = (RoofSection)srcItems[index].Clone();
        }
      }
      // The copy keeps the source order, but its IsUnique stays false whatever the source setting
      // is.
      list._data.Count = count;
      return list;
    }

    /// <summary>
    /// Copies the <see cref="RoofSectionList"/> or a portion of it to a one-dimensional array.
    /// </summary>
    /// <param name="array">
    /// The one-dimensional <see cref="Array"/> that is the destination
    /// of the elements copied from <see cref="RoofSectionList"/>.
    /// The <see cref="Array"/> must have zero-based indexing.
    /// </param>
    public void CopyTo(RoofSection[] array)
    {
      ((ICollection)this).CopyTo(array, 0);
    }

    /// <summary>
    /// Copies the <see cref="RoofSectionList"/> to a one-dimensional array, starting at the specified index of the target array.
    /// </summary>
    /// <param name="array">
    /// The one-dimensional <see cref="Array"/> that is the destination
    /// of the elements copied from <see cref="RoofSectionList"/>.
    /// The <see cref="Array"/> must have zero-based indexing.
    /// </param>
    /// <param name="arrayIndex">
    /// The zero-based index in <paramref name="array"/> at which copying begins.
    /// </param>
    public void CopyTo(RoofSection[] array, int arrayIndex)
    {
      ((ICollection)this).CopyTo(array, arrayIndex);
    }

    /// <summary>
    /// Copies the <see cref="RoofSectionList"/> to an <see cref="Array"/>,
    /// starting at a particular <see cref="Array"/> index.
    /// </summary>
    /// <param name="array">
    /// The one-dimensional <see cref="Array"/> that is the destination of the elements
    /// copied from <see cref="RoofSectionList"/>.
    /// The <see cref="Array"/> must have zero-based indexing.
    /// </param>
    /// <param name="arrayIndex">
    /// A 32-bit integer that represents the index in array at which copying begins.
    /// </param>
    void ICollection.CopyTo(Array array, int arrayIndex)
    {
      // Checks run before copying, so an array that is too small throws and nothing is written to
      // it.
      _data.CheckTargetArray(array, arrayIndex);
      Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
    }

    /// <summary>
    /// Returns an enumerator that iterates through the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <returns>
    /// An enumerator that can be used to iterate through the <see cref="RoofSectionList"/>.
    /// </returns>
    public IRoofSectionEnumerator GetEnumerator()
    {
      // The enumerator reads the shared Data directly. It sees changes to Count but does not copy
      // the items.
      return new Enumerator(_data);
    }

    /// <summary>
    /// Returns an enumerator that iterates through the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <returns>
    /// An enumerator that can be used to iterate through the <see cref="RoofSectionList"/>.
    /// </returns>
    IEnumerator IEnumerable.GetEnumerator()
    {
      return (IEnumerator)GetEnumerator();
    }

    /// <summary>
    /// Searches for the specified object and returns the zero-based index of the first occurrence within the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="value">
    /// The element to locate in the <see cref="RoofSectionList"/>.
    /// </param>
    /// <returns>
    /// <para>
    /// The zero-based index of the first occurrence of <paramref name="value"/> within the <see cref="RoofSectionList"/>, if found.
    /// </para>
    /// <para>
    /// -1 otherwise.
    /// </para>
    /// </returns>
    public int IndexOf(RoofSection value)
    {
      var count = _data.Count;
      var items = _data.Items;
      // Nulls are searched separately so that the non-null branch never compares against a null
      // value.
      if (value == null) {
        for (int index = 0; index < count; ++index) {
          if (items[index] == null) {
            return index;
          }
        }
        return -1;
      }
      for (int index = 0; index < count; ++index) {
        // Matching uses the == operator, not Equals. Contains, Remove and the uniqueness checks
        // all follow this same rule.
        if (value == items[index]) {
          return index;
        }
      }
      return -1;
    }

    /// <summary>
    /// Searches for the specified object and returns the zero-based index of the first occurrence within the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="value">
    /// The element to locate in the <see cref="RoofSectionList"/>.
    /// </param>
    /// <returns>
    /// <para>
    /// The zero-based index of the first occurrence of <paramref name="value"/> within the <see cref="RoofSectionList"/>, if found.
    /// </para>
    /// <para>
    /// -1 otherwise.
    /// </para>
    /// </returns>
    int IList.IndexOf(object value)
    {
      return IndexOf((RoofSection)value);
    }

    /// <summary>
    /// Inserts an element into the <see cref="RoofSectionList"/> at the specified index.
    /// </summary>
    /// <param name="index">
    /// The zero-based index at which <paramref name="value"/> is to be inserted.
    /// </param>
    /// <param name="value">
    /// The element to insert.
    /// </param>
    public virtual void Insert(int index, RoofSection value)
    {
      var count = _data.Count;
      if (index < 0) {
        throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
      }
      // Index equal to Count is allowed and appends at the end.
      if (index > count) {
        throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");
      }
      if (_data.IsUnique) {
        ValidateElement(value);
      }
      // Grow before shifting, because the shift writes one slot past the current Count.
      if (count == _data.Items.Length) {
        _data.EnsureCapacity(count + 1);
      }
      if (index < count) {
        // Array.Copy handles the overlapping source and target in the same array. For example,
        // with Count 4 and index 1, items 1..3 move to 2..4.
        Array.Copy(_data.Items, index, _data.Items, index + 1, count - index);
      }
      _data.Items[index] = value;
      _data.Count++;
    }

    /// <summary>
    /// Inserts an element into the <see cref="RoofSectionList"/> at the specified index.
    /// </summary>
    /// <param name="index">
    /// The zero-based index at which <paramref name="value"/> is to be inserted.
    /// </param>
    /// <param name="value">
    /// The element to insert.
    /// </param>
    void IList.Insert(int index, object value)
    {
      Insert(index, (RoofSection)value);
    }

    /// <summary>
    /// Returns a read-only wrapper for the specified <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="collection">
    /// The <see cref="RoofSectionList"/> to wrap.
    /// </param>
    /// <returns>
    /// A read-only wrapper around <paramref name="collection"/>.
    /// </returns>
    public static RoofSectionList ReadOnly(RoofSectionList collection)
    {
      if (collection == null) {
        throw new BaseArgumentNullException("collection");
      }
      // The wrapper shares this list's Data, so it is a live read-only view, not a snapshot.
      return new ReadOnlyCollection(collection._data);
    }

    /// <summary>
    /// Removes the first occurrence of a specific element from the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="value">
    /// The element to remove from the <see cref="RoofSectionList"/>.
    /// </param>
    public void Remove(RoofSection value)
    {
      // Only the first occurrence is removed. Removing a value that is not present does nothing.
      var index = IndexOf(value);
      if (index >= 0) {
        RemoveAt(index);
      }
    }

    /// <summary>
    /// Removes the first occurrence of a specific element from the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="value">
    /// The element to remove from the <see cref="RoofSectionList"/>.
    /// </param>
    void IList.Remove(object value)
    {
      Remove((RoofSection)value);
    }

    /// <summary>
    /// Removes the element at the specified index of the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="index">
    /// The zero-based index of the element to remove.
    /// </param>
    public virtual void RemoveAt(int index)
    {
      if (index < 0) {
        throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
      }
      if (index >= _data.Count) {
        throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
      }
      int sourceIndex;
      int count;
      RoofSection[] items;
      // Count is lowered before the shift, so the new Count is both the number of items and the
      // index of the last slot to clear.
      sourceIndex = _data.Count - 1;
      _data.Count = sourceIndex;
      count = sourceIndex;
      items = _data.Items;
      if (index < count) {
        // For example, with Count 5 and index 1, items 2..4 move to 1..3, and slot 4 is then
        // cleared.
        Array.Copy(items, index + 1, items, index, count - index);
      }
      // Clear the vacated last slot so the list keeps no reference to the moved element.
      items[count] = null;
    }

    /// <summary>
    /// Removes a range of elements from the <see cref="RoofSectionList"/>.
    /// </summary>
    /// <param name="index">
    /// The zero-based starting index of the range of elements to remove.
    /// </param>
    /// <param name="count">
    /// The number of elements to remove.
    /// </param>
    public virtual void RemoveRange(int index, int count)
    {
      if (index < 0) {
        throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
      }
      if (count < 0) {
        throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
      }
      // For example, with Count 10, index 8 and count 3 is refused because 8 + 3 > 10.
      if (index + count > _data.Count) {
        throw new BaseArgumentException("Arguments denote invalid range of elements.");
      }
      if (count == 0) {
        return;
      }
      // For example, with Count 10, index 2 and count 3: Count becomes 7, items 5..9 move to 2..6,
      // and slots 7..9 are cleared.
      _data.Count -= count;
      if (index < _data.Count) {
        Array.Copy(_data.Items, index + count, _data.Items, index, _data.Count - index);
      }
      // Clear the tail slots left behind by the shift so removed elements are not kept alive.
      Array.Clear(_data.Items, _data.Count, count);
    }

    /// <summary>
    /// Reverses the order of the elements in the entire <see cref="RoofSectionList"/>.
    /// </summary>
    public virtual void Reverse()
    {
      if (_data.Count > 1) {
        Array.Reverse(_data.Items, 0, _data.Count);
      }
    }

    /// <summary>
    /// Reverses the order of the elements in the specified range.
    /// </summary>
    /// <param name="index">
    /// The zero-based starting index of the range to reverse.
    /// </param>
    /// <param name="count">
    /// The number of elements in the range to reverse.
    /// </param>
    public virtual void Reverse(int index, int count)
    {
      if (index < 0) {
        throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
      }
      if (count < 0) {
        throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
      }
      if (index + count > _data.Count) {
        throw new BaseArgumentException("Arguments denote invalid range of elements.");
      }
      // A range of 0 or 1 elements is left as it is, after the range has been validated.
      if (count > 1 && _data.Count > 1) {
        Array.Reverse(_data.Items, index, count);
      }
    }

    /// <summary>
    /// Sorts the elements in the entire <see cref="RoofSectionList"/> using the <see cref="IComparable"/> implementation of each element.
    /// </summary>
    public virtual void Sort()
    {
      // Sorting without a comparer uses the default comparer, which requires the elements to
      // implement IComparable when at least two are compared.
      if (_data.Count > 1) {
        // Use the default comparer to sort the specified range.
        System.Array.Sort<RoofSection>(_data.Items, 0, _data.Count);
      }
    }

    /// <summary>
    /// Sorts the elements in the entire <see cref="RoofSectionList"/> using the specified <see cref="IComparer"/>.
    /// </summary>
    /// <param name="comparer">
    /// The <see cref="IComparer"/> implementation to use when comparing elements,
    /// or null to use the <see cref="IComparable"/> implementation of each element.
    /// </param>
    public virtual void Sort(IComparer comparer)
    {
      if (_data.Count > 1) {
        Array.Sort(_data.Items, 0, _data.Count, comparer);
      }
    }

    /// <summary>
    /// Sorts the elements in a range of elements in <see cref="RoofSectionList"/> using the specified <see cref="IComparer"/>.
    /// </summary>
    /// <param name="index">
    /// The zero-based starting index of the range to sort.
    /// </param>
    /// <param name="count">
    /// The length of the range to sort.
    /// </param>
    /// <param name="comparer">
    /// The <see cref="IComparer"/> implementation to use when comparing elements,
    /// or null to use the <see cref="IComparable"/> implementation of each element.
    /// </param>
    public virtual void Sort(int index, int count, IComparer comparer)
    {
      if (index < 0) {
        throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
      }
      if (count < 0) {
        throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
      }
      if (index + count > _data.Count) {
        throw new BaseArgumentException("Arguments denote invalid range of elements.");
      }
      if (count > 1 && _data.Count > 1) {
        Array.Sort(_data.Items, index, count, comparer);
      }
    }

    /// <summary>
    /// Copies the elements of the <see cref="RoofSectionList"/> to a new array.
    /// </summary>
    /// <returns>
    /// An array containing copies of the elements of the <see cref="RoofSectionList"/>.
    /// </returns>
    public RoofSection[] ToArray()
    {
      var array = new RoofSection[_data.Count];
      // The new array has exactly Count slots. Spare capacity is never exposed.
      Array.Copy(_data.Items, array, _data.Count);
      return array;
    }

    /// <summary>
    /// Sets the capacity of the <see cref="RoofSectionList"/> to the actual number of elements it contains, rounded up to a nearby, implementation-specific value.
    /// </summary>
    public virtual void TrimToSize()
    {
      // On an empty list SetCapacity(0) allocates DefaultCapacity slots, so the capacity after
      // trimming is 16, not 0.
      _data.SetCapacity(_data.Count);
    }

    #endregion

    #region private helpers

    /// <summary>
    /// Shared by the copy constructors and both AddRange overloads. Count gives the number of
    /// leading source slots to take.
    /// </summary>
    private void AddRangeInternal(RoofSection[] array, int count)
    {
      // Adding nothing returns early, before any validation or growth.
      if (count == 0) {
        return;
      }
      // Each new element is checked only against the elements already in the list. The check runs
      // before any element is copied.
      if (_data.IsUnique) {
        for (int index = 0; index < count; ++index) {
          ValidateElement(array[index]);
        }
      }
      // EnsureCapacity takes the larger of double the current size and the size needed. For
      // example, with 10 items in 32 slots, adding 50 more grows the array to 60.
      if (_data.Count + count > _data.Items.Length) {
        _data.EnsureCapacity(_data.Count + count);
      }
      Array.Copy(array, 0, _data.Items, _data.Count, count);
      _data.Count += count;
    }

    /// <summary>
    /// Scans from the end and stops before index 0, since the first element cannot repeat an
    /// earlier one. The cost is O(n²).
    /// </summary>
    private void ValidateArray()
    {
      var items = _data.Items;
      for (int index = _data.Count - 1; index > 0; --index) {
        // IndexOf returns the first match, so a result smaller than the current index means an
        // earlier equal element exists. Two nulls count as a duplicate.
        if (IndexOf(items[index]) < index) {
          throw new InvalidOperationException("Collection cannot contain duplicate elements.");
        }
      }
    }

    private void ValidateElement(RoofSection value)
    {
      if (IndexOf(value) >= 0) {
        throw new BaseNotSupportedException("Unique collections cannot contain duplicate elements.");
      }
    }

    /// <summary>
    /// Allows the element to match only the slot being replaced.
    /// </summary>
    private void ValidateElement(RoofSection value, int index)
    {
      var oldIndex = IndexOf(value);
      if (oldIndex >= 0 && oldIndex != index) {
        throw new BaseNotSupportedException("Unique collections cannot contain duplicate elements.");
      }
    }

    #endregion

    #region classes

    /// <summary>
    /// Holds all list state, so the list and its read-only wrappers can share one instance.
    /// </summary>
    [Serializable]
    [NotObfuscate]
    private sealed class Data
    {
      #region  methods

      public void CheckTargetArray(Array array, int arrayIndex)
      {
        if (array == null) {
          throw new BaseArgumentNullException("array");
        }
        if (array.Rank > 1) {
          throw new BaseArgumentException("Argument cannot be multidimensional.", "array");
        }
        // An empty list can be copied to index 0 of any array, including an empty one. Without
        // this step, the next check would throw for a zero-length target.
        if (arrayIndex == 0 && Count == 0) {
          return;
        }
        if (arrayIndex < 0) {
          throw new BaseArgumentOutOfRangeException("arrayIndex", arrayIndex, "Argument cannot be negative.");
        }
        if (arrayIndex >= array.Length) {
          throw new BaseArgumentException("Argument must be less than array length.", "arrayIndex");
        }
        // For example, 5 items starting at index 3 need an array length of at least 8.
        if (Count > array.Length - arrayIndex) {
          throw new BaseArgumentException("Argument section must be large enough for collection.", "array");
        }
      }

      public void EnsureCapacity(int minimum)
      {
        int capacity;
        // Double the size, or start at DefaultCapacity when the array is empty, so repeated adds
        // cost amortized constant time.
        capacity = Items.Length == 0 ? DefaultCapacity : Items.Length * 2;
        if (capacity < minimum) {
          capacity = minimum;
        }
        SetCapacity(capacity);
      }

      public void SetCapacity(int capacity)
      {
        if (capacity == Items.Length) {
          return;
        }
        // A capacity of 0 is replaced by DefaultCapacity slots, so the backing array is never left
        // empty by this method.
        if (capacity == 0) {
          Items = new RoofSection[DefaultCapacity];
          return;
        }
        var items = new RoofSection[capacity];
        // Only the first Count slots are copied. The caller guarantees capacity is not less than
        // Count.
        Array.Copy(Items, items, Count);
        Items = items;
      }

      #endregion

      [NotObfuscate]
      public const int DefaultCapacity = 16;
      [NotObfuscate]
      public RoofSection[] Items;
      [NotObfuscate]
      public int Count;
      [NotObfuscate]
      public bool IsUnique;
    }

    [Serializable]
    private sealed class Enumerator : IRoofSectionEnumerator, IEnumerator
    {
      #region constructors and destructors

      internal Enumerator(RoofSectionList.Data data)
      {
        _data = data;
        // Count is used as the version stamp, so only changes in the number of items invalidate
        // the enumerator. Replacing an element through the indexer does not.
        _version = data.Count;
        _index = -1;
      }
      #endregion

      #region methods

      public RoofSection Current
      {
        get
        {
          // Before the first MoveNext, or after the last one, Current throws instead of returning
          // a stale slot.
          if (_index < 0 || _index >= _data.Count) {
            throw new InvalidOperationException("Enumerator is not on a collection element.");
          }
          return _data.Items[_index];
        }
      }

      object IEnumerator.Current
      {
        get { return Current; }
      }

      public bool MoveNext()
      {
        if (_version != _data.Count) {
          throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
        }
        // The bound is the Count taken at creation or Reset, which the check above keeps equal to
        // the live Count.
        return ++_index < _version;
      }

      public void Reset()
      {
        // Reset takes a new snapshot of Count, so an enumerator invalidated by a modification can
        // be used again.
        _version = _data.Count;
        _index = -1;
      }

      #endregion

      private readonly Data _data;
      private int _version;
      private int _index;
    }

    #endregion

    /// <summary>
    /// Readonly: the Data instance is fixed for the list's lifetime, while its contents may change.
    /// </summary>
    [NotObfuscate]
    private readonly Data _data;

    #region ReadOnlyCollection

    /// <summary>
    /// Every mutating member throws. Sharing Data means changes made through the original list are
    /// still visible here.
    /// </summary>
    private sealed class ReadOnlyCollection : RoofSectionList
    {
      public ReadOnlyCollection(Data data)
        : base(data)
      {
      }

      public override int Capacity
      {
        get { return base.Capacity; }
        set { throw new BaseNotSupportedException("Read-only collections cannot be modified."); }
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
        set { throw new BaseNotSupportedException("Read-only collections cannot be modified."); }
      }

      public override RoofSection this[int index]
      {
        get { return base[index]; }
        set { throw new BaseNotSupportedException("Read-only collections cannot be modified."); }
      }

      public override int Add(RoofSection value)
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void AddRange(RoofSectionList collection)
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void AddRange(RoofSection[] array)
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void Clear()
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override object Clone()
      {
        // Cloning copies the items into new Data and wraps it again, so the clone is read-only and
        // independent of the source list.
        return new ReadOnlyCollection(((RoofSectionList)(base.Clone()))._data);
      }

      public override void Insert(int index, RoofSection value)
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void RemoveAt(int index)
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void RemoveRange(int index, int count)
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void Reverse()
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void Reverse(int index, int count)
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void Sort()
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void Sort(IComparer comparer)
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void Sort(int index, int count, IComparer comparer)
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }

      public override void TrimToSize()
      {
        throw new BaseNotSupportedException("Read-only collections cannot be modified.");
      }
    }

    #endregion
  }
}
