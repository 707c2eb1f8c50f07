using System;
using System.Collections;
using System.Collections.Generic;

using Torvolio.PrilaZo;

namespace Brivelin.Plugins.Export3D.Collections
{
    /// <summary>Implements a typed collection of <see cref="Export3DMenuEntry"/> objects.</summary>
    /// <remarks><para>The <see cref="System.Collections.IList"/> interface is implemented using explicit interface members.</para>
    /// <para>The <see cref="System.ICloneable.Clone"/> method performs a shallow copy of the collection.</para></remarks>
    [Serializable]
    public class Export3DMenuEntryList :
        ICollection,
        IEnumerable,
        ICloneable,
        IExport3DMenuEntryList,
        IExport3DMenuEntryCollection,
        IList
    {
        #region Fields

        /// <summary>
        /// All state lives in a shared Data object, so a read-only wrapper made by ReadOnly sees
        /// later changes to the list it wraps.
        /// </summary>
        [NineRays.Obfuscator.NotObfuscate()]
        private readonly Data                   _data;

        #endregion

        #region Constructors
        /// <summary>Initializes a new <see cref="Export3DMenuEntryList"/> class that
        /// shares the specified data storage.</summary>
        private Export3DMenuEntryList(Data data)
        {
            // This constructor shares storage instead of copying it; it is used only by the
            // read-only wrapper.
            _data               = data;
        }

        #endregion

        #region Constructors

        /// <summary>Initializes a new <see cref="Export3DMenuEntryList"/> class that is
        /// empty and has the default initial capacity.</summary>
        public Export3DMenuEntryList()
        {
            _data = new Data();
            _data.Items         = new Export3DMenuEntry[Data.DefaultCapacity];
        }

        /// <summary>Initializes a new <see cref="Export3DMenuEntryList"/> class that is
        /// empty and has the specified initial capacity.</summary>
        /// <param name="capacity">The number of elements that the
        /// new list can initially store. Must be non-negative.</param>
        public Export3DMenuEntryList(int capacity)
        {
            // A capacity of zero is allowed here; the first Add then grows the array to
            // DefaultCapacity, because EnsureCapacity starts from 16 when the length is zero.
            if (capacity < 0)
                throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");

            _data = new Data();
            _data.Items         = new Export3DMenuEntry[capacity];
        }

        /// <summary>Initializes a new <see cref="Export3DMenuEntryList"/> class that
        /// contains elements copied from the specified list and has sufficient capacity
        /// to accommodate the number of elements copied.</summary>
        /// <param name="collection">The <see cref="Export3DMenuEntryList"/> whose elements are copied to the new list.</param>
        /// <remarks>The elements are copied onto the <see cref="Export3DMenuEntryList"/> in the
        /// same order they are read by the enumerator of the collection.</remarks>
        public Export3DMenuEntryList(Export3DMenuEntryList collection)
        {
            if (collection == null)
                throw new BaseArgumentNullException("collection");

            _data = new Data();
            // Only the first collection.Count slots of the source array are copied, so spare
            // capacity in the source is not carried over.
            _data.Items         = new Export3DMenuEntry[collection.Count];
            Private_AddRange(collection._data.Items, collection.Count);
        }

        /// <summary>Initializes a new <see cref="Export3DMenuEntryList"/> class that
        /// contains elements copied from the specified array and has sufficient capacity
        /// to accommodate the number of elements copied.</summary>
        /// <param name="array">The <see cref="Array"/> whose elements are copied to the new list.</param>
        /// <remarks>The elements are copied onto the <see cref="Export3DMenuEntryList"/> in the
        /// same order they are read by the enumerator of the collection.</remarks>
        public Export3DMenuEntryList(Export3DMenuEntry[] array)
        {
            if (array == null)
                throw new BaseArgumentNullException("array");

            _data = new Data();
            // A null element in the array is copied as is.
            _data.Items        = new Export3DMenuEntry[array.Length];
            Private_AddRange(array, array.Length);
        }

        #endregion

        #region Methods

        /// <summary>Gets or sets the number of elements the <see cref="Export3DMenuEntryList"/> can contain.</summary>
        /// <value>The number of elements the <see cref="Export3DMenuEntryList"/> can contain.</value>
        /// <exception cref="BaseArgumentOutOfRangeException">
        ///    <para><i>value</i> is less than <see cref="Count"/>.</para>
        /// </exception>
        /// <remarks><see cref="Capacity"/> is the number of elements the <see cref="Export3DMenuEntryList"/> can store.
        /// <see cref="Count"/> is the number of elements that are actually in the <see cref="Export3DMenuEntryList"/>.
        /// <para><see cref="Capacity"/> is always greater than or equal to <see cref="Count"/>.
        /// If <see cref="Count"/> exceeds <see cref="Capacity"/> while adding elements, the capacity is increased by automatically
        /// reallocating the internal array before copying the old elements and adding the new elements.</para>
        /// <para>If the capacity is significantly larger than the count and you want
        /// to reclaim the memory, call <see cref="TrimToSize"/>.</para></remarks>
        public virtual int Capacity
        {
            // Capacity is the length of the backing array, not the number of items.
            get { return _data.Items.Length; }
            set
            {
                // Shrinking below Count is refused, so a capacity change never drops stored items.
                if (value < _data.Count)
                    throw new BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");

                // A new capacity of zero gives a fresh array of DefaultCapacity instead of an
                // empty one.
                _data.EnsureCapacityEx(value);
            }
        }

        /// <inheritdoc/>
        /// <value>The number of elements actually contained in the <see cref="Export3DMenuEntryList"/>.</value>
        /// <remarks><see cref="Count"/> is the number of elements that are actually in the <see cref="Export3DMenuEntryList"/>.
        /// <see cref="Capacity"/> is the number of elements the <see cref="Export3DMenuEntryList"/> can store.
        /// <para><see cref="Capacity"/> is always greater than or equal to <see cref="Count"/>.
        /// If <see cref="Count"/> exceeds <see cref="Capacity"/> while adding elements, the capacity is increased by automatically
        /// reallocating the internal array before copying the old elements and adding the new elements.</para></remarks>
        public int Count
        {
            get { return _data.Count; }
        }

        /// <inheritdoc/>
        /// <value>This property always returns <see langword="false"/>.</value>
        public virtual bool IsFixedSize
        {
            get { return false; }
        }

        /// <inheritdoc/>
        /// <value>This property always returns <see langword="false"/>.</value>
        public virtual bool IsReadOnly
        {
            get { return false; }
        }

        /// <inheritdoc/>
        /// <value>This property always returns <see langword="false"/>.</value>
        public bool IsSynchronized
        {
            get { return false; }
        }

        /// <inheritdoc cref="IExport3DMenuEntryCollection.IsUnique"/>
        /// <remarks><para><i>The thread-safety of this member is not guaranteed; any code
        /// that wishes to access the list in a multi-threaded environment must synchronize access using <see cref="SyncRoot"/>.</i></para></remarks>
        public virtual bool IsUnique
        {
            // Uniqueness is a per-list switch kept in Data, and Clone carries it over.
            get { return _data.IsUnique; }
            set
            {
                // Setting the same value again skips the full duplicate scan.
                if (value == _data.IsUnique)
                    return;
                // Turning uniqueness on scans the existing items first and throws if they already
                // contain a duplicate, so the flag is set only when the list really is unique.
                if (value)
                    Private_ValidateUnique();
                _data.IsUnique      = value;
            }
        }

        /// <inheritdoc/>
        /// <exception cref="BaseArgumentOutOfRangeException"><para><i>index</i> is negative.</para> <para>- or -</para>
        /// <para><i>index</i> equals or exceeds <see cref="Count"/>.</para></exception>
        /// <exception cref="NotSupportedException">The collection is unique
        /// and already contains the <i>value</i> at another index.</exception>
        public virtual Export3DMenuEntry this[int index]
        {
            get
            {
                if (index < 0)
                    throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
                if (index >= _data.Count)
                    throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");

                // Index checks compare against Count, so slots between Count and Capacity can
                // never be read.
                return _data.Items[index];
            }
            set
            {
                if (index < 0)
                    throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
                if (index >= _data.Count)
                    throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");

                // Writing a value to the index it already occupies is allowed; only a copy at
                // another index is rejected.
                if (_data.IsUnique)
                    Private_ValidateUnique(value, index);

                _data.Items[index]  = value;
            }
        }

        /// <inheritdoc/>
        object IList.this[int index]
        {
            // The non-generic indexer casts, so a value of the wrong type throws
            // InvalidCastException before any range check.
            get { return this[index]; }
            set { this[index]   = (Export3DMenuEntry)value; }
        }

        /// <inheritdoc/>
        /// <remarks><para>Enumeration of an <see cref="Export3DMenuEntryList"/> instance is not a thread-safe procedure. This property provides the
        /// root object that can be shared between multiple threads to synchronize access to the collection.</para></remarks>
        public object SyncRoot
        {
            // The sync root is the shared Data object, so a list and its read-only wrapper lock on
            // the same object.
            get { return _data; }
        }

        /// <summary>Adds an object to the end of the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <param name="value">The <see cref="Export3DMenuEntry"/> to be added to the end of the list.</param>
        /// <returns>The <see cref="Export3DMenuEntryList"/> index at which the <i>value</i> has been added.</returns>
        /// <exception cref="NotSupportedException"><para>The collection is unique
        /// and already contains the <i>value</i>.</para></exception>
        public virtual int Add(Export3DMenuEntry value)
        {
            // The duplicate check comes before any resize, so a rejected value leaves the list
            // unchanged.
            if (_data.IsUnique)
                Private_ValidateUnique(value);

            // resize the list
            int index           = _data.Count;
            // Growth happens only when the array is full; EnsureCapacity at least doubles it, so
            // 16 becomes 32 on the seventeenth Add.
            if (index == _data.Items.Length)
                _data.EnsureCapacity(index + 1);

            _data.Items[index]  = value;
            // The post-increment returns the index the value was stored at, which is the old
            // Count.
            return _data.Count++;
        }

        /// <inheritdoc/>
        int IList.Add(object value)
        {
            return Add((Export3DMenuEntry)value);
        }

        /// <summary>Adds the elements of a <see cref="Export3DMenuEntryList"/> to the end of the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <param name="collection">The <see cref="Export3DMenuEntryList"/> whose elements should be added to the end of the <see cref="Export3DMenuEntryList"/>.</param>
        /// <exception cref="BaseArgumentNullException"><i>collection</i> is <see langword="null"/>.</exception>
        /// <exception cref="NotSupportedException"><para>The collection is unique
        /// and at least one of the elements to insert already exists in the collection.</para></exception>
        /// <remarks>The <see cref="Export3DMenuEntryList"/> is expanded to accommodate all the new elements.</remarks>
        public virtual void AddRange(Export3DMenuEntryList collection)
        {
            if (collection == null)
                throw new BaseArgumentNullException("collection");
            
            // Only the first Count items of the source are added, which excludes its unused slots.
            Private_AddRange(collection._data.Items, collection.Count);
        }

        /// <summary>Adds the elements of an <see cref="Array"/> to the end of the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <param name="array">The <see cref="Array"/> whose elements should be added to the end of the <see cref="Export3DMenuEntryList"/>.</param>
        /// <exception cref="BaseArgumentNullException"><i>array</i> is <see langword="null"/>.</exception>
        /// <exception cref="NotSupportedException">The collection is unique
        /// and at least one of the elements to insert already exists in the collection.</exception>
        /// <remarks>The <see cref="Export3DMenuEntryList"/> is expanded to accommodate all the new elements.</remarks>
        public virtual void AddRange(Export3DMenuEntry[] array)
        {
            if (array == null)
                throw new BaseArgumentNullException("array");

            Private_AddRange(array, array.Length);
        }

        /// <summary>Performs a binary search for the specified object in the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <param name="value">The <see cref="Export3DMenuEntry"/> to locate in the <see cref="Export3DMenuEntryList"/>. The value can be <see langword="null"/>.</param>
        /// <param name="comparer">The <see cref="IComparer"/> implementation to use when comparing
        /// elements, or null to use the default <see cref="IComparer"/> for the type of element.</param>
        /// <returns>The zero-based index of the value in the <see cref="Export3DMenuEntryList"/> if found; otherwise,
        /// a negative number that is the bitwise complement of the index of the next element that is larger than <i>value</i>.</returns>
        /// <exception cref="InvalidOperationException"><i>comparer</i> is null, and the default comparer <see cref="Comparer"/>.Default
        /// cannot find a comparer definition for the source type.</exception>
        /// <remarks>The method performs a binary search; therefore, the <see cref="Export3DMenuEntryList"/> must already
        /// be sorted before performing a <see cref="BinarySearch(Export3DMenuEntry, IComparer)"/> operation.</remarks>
        public int BinarySearch(Export3DMenuEntry value, IComparer comparer)
        {
            // Only the first Count items are searched, so the unused tail of the array never
            // affects the result.
            return System.Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
        }

        /// <summary>Performs a binary search for the specified object in the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <param name="index">The zero-based index at which the range to search starts.</param>
        /// <param name="count">The number of elements in the range to search.</param>
        /// <param name="value">The <see cref="Export3DMenuEntry"/> to locate in the <see cref="Export3DMenuEntryList"/>. The value can be <see langword="null"/>.</param>
        /// <param name="comparer">The <see cref="IComparer"/> implementation to use when comparing
        /// elements, or null to use the default <see cref="IComparer"/> for the type of element.</param>
        /// <returns>The zero-based index of the value in the <see cref="Export3DMenuEntryList"/> if found; otherwise,
        /// a negative number that is the bitwise complement of the index of the next element that is larger than value.</returns>
        /// <exception cref="BaseArgumentOutOfRangeException"><para><i>index</i> is negative.</para> <para>- or -</para>
        /// <para><i>count</i> is negative.</para></exception>
        /// <exception cref="ArgumentException"><i>index</i> and <i>count</i> do not denote a valid range in the <see cref="Export3DMenuEntryList"/>.</exception>
        /// <exception cref="InvalidOperationException"><i>comparer</i> is null, and the default comparer <see cref="Comparer"/>.Default
        /// cannot find a comparer definition for the source type.</exception>
        /// <remarks>The method performs a binary search; therefore, the <see cref="Export3DMenuEntryList"/> must already
        /// be sorted before performing a <see cref="BinarySearch(Export3DMenuEntry, IComparer)"/> operation.</remarks>
        public int BinarySearch(int index, int count, Export3DMenuEntry value, IComparer comparer)
        {
            if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (count < 0)
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            // For Count 5, index 3 with count 2 is accepted, while index 3 with count 3 is
            // rejected.
            if (index + count > _data.Count)
                throw new ArgumentException("Arguments denote invalid range of elements.");

            return System.Array.BinarySearch(_data.Items, index, count, value, comparer);
        }

        /// <inheritdoc/>
        /// <remarks>Removes all elements; the capacity stays unchanged.</remarks>
        public virtual void Clear()
        {
            // Clearing an empty list does nothing. Otherwise the used slots are set to null so
            // they no longer hold references, and the capacity is kept.
            if (_data.Count == 0)
                return;
            System.Array.Clear(_data.Items, 0, _data.Count);
            _data.Count         = 0;
        }

        /// <summary>Creates a shallow copy of the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <returns>A new <see cref="object"/> that is a copy of this instance.</returns>
        /// <remarks>This member returns a new <see cref="Export3DMenuEntryList"/> as an <see cref="object"/> containing the same elements,
        /// but with no duplicated data.</remarks>
        public virtual object Clone()
        {
            // The clone is sized to Count exactly; an empty source gets a zero-length array that
            // grows to 16 on its first Add.
            Export3DMenuEntryList list = new Export3DMenuEntryList(_data.Count);
            // The copy is shallow, so both lists refer to the same Export3DMenuEntry objects.
            System.Array.Copy(_data.Items, 0, list._data.Items, 0, _data.Count);
            list._data.Count   = _data.Count;
            list._data.IsUnique = _data.IsUnique;
            return list;
        }

        /// <inheritdoc/>
        public bool Contains(Export3DMenuEntry value)
        {
            return IndexOf(value) >= 0;
        }

        /// <inheritdoc/>
        bool IList.Contains(object value)
        {
            return Contains((Export3DMenuEntry)value);
        }

        /// <inheritdoc/>
        public void CopyTo(Export3DMenuEntry[] array)
        {
            ((ICollection)this).CopyTo(array, 0);
        }

        /// <inheritdoc/>
        public void CopyTo(Export3DMenuEntry[] array, int arrayIndex)
        {
            ((ICollection)this).CopyTo(array, arrayIndex);
        }

        /// <inheritdoc/>
        void ICollection.CopyTo(Array array, int arrayIndex)
        {
            // Validation comes first, so a bad target array throws before anything is copied.
            _data.EnsureCopyTo(array, arrayIndex);
            System.Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
        }

        /// <inheritdoc/>
        public IExport3DMenuEntryEnumerator GetEnumerator()
        {
            // The enumerator reads the shared Data object directly, so it sees changes made
            // through any list that shares it.
            return new Enumerator(_data);
        }

        /// <inheritdoc/>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return (IEnumerator)GetEnumerator();
        }

        /// <inheritdoc/>
        public int IndexOf(Export3DMenuEntry value)
        {
            int cnt             = _data.Count;
            Export3DMenuEntry[] arr = _data.Items;
            // Null is searched separately with a reference check against null slots.
            if (value == null)
            {
                for (int i = 0; i < cnt; i++)
                {
                    if (arr[i] == null)
                        return i;
                }
                return -1;
            }
            for (int i = 0; i < cnt; i++)
            {
                // Comparison uses reference equality; two different entries for the same writer
                // are never treated as equal.
                if (value == arr[i])
                    return i;
            }
            return -1;
        }

        /// <inheritdoc/>
        int IList.IndexOf(object value)
        {
            return IndexOf((Export3DMenuEntry)value);
        }

        /// <inheritdoc/>
        /// <exception cref="BaseArgumentOutOfRangeException"><para><i>index</i> is negative.</para> <para>- or -</para>
        /// <para><i>index</i> is larger than the length of the <see cref="Export3DMenuEntryList"/>.</para></exception>
        /// <exception cref="NotSupportedException"><para>The collection is unique
        /// and already contains the <i>value</i>.</para></exception>
        public virtual void Insert(int index, Export3DMenuEntry value)
        {
            int count           = _data.Count;
            if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            // An index equal to Count is allowed and appends the value.
            if (index > count)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");

            // The duplicate check comes before any shifting or resizing, so a rejected insert
            // leaves the list unchanged.
            if (_data.IsUnique)
                Private_ValidateUnique(value);

            // resize the list
            if (count == _data.Items.Length)
                _data.EnsureCapacity(count + 1);

            // Items from index onward move one slot to the right; for Count 4 and index 1, slots 1
            // to 3 move to 2 to 4.
            if (index < count)
                System.Array.Copy(_data.Items, index, _data.Items, index + 1, count - index);
            _data.Items[index]  = value;
            ++_data.Count;
        }

        /// <inheritdoc/>
        void IList.Insert(int index, object value)
        {
            Insert(index, (Export3DMenuEntry)value);
        }

        /// <summary>Returns a read-only wrapper for the specified list.</summary>
        /// <param name="collection">The list to wrap.</param>
        /// <value>A read-only wrapper around the collection.</value>
        /// <exception cref="BaseArgumentNullException"><i>collection</i> is <see langword="null"/>.</exception>
        /// <remarks>The wrapper shares the data storage of the wrapped list.</remarks>
        public static Export3DMenuEntryList ReadOnly(Export3DMenuEntryList collection)
        {
            if (collection == null)
                throw new BaseArgumentNullException("collection");

            // The wrapper shares the same Data object, so it is a live view and not a snapshot.
            return new ReadOnlyExport3DMenuEntryList(collection._data);
        }

        /// <inheritdoc/>
        public void Remove(Export3DMenuEntry value)
        {
            // Only the first occurrence is removed, and an absent value is ignored without an
            // error.
            int index           = IndexOf(value);
            if (index >= 0)
                RemoveAt(index);
        }

        /// <inheritdoc/>
        void IList.Remove(object value)
        {
            Remove((Export3DMenuEntry)value);
        }

        /// <inheritdoc/>
        /// <exception cref="BaseArgumentOutOfRangeException"><para><i>index</i> is negative.</para> <para>- or -</para>
        /// <para><i>index</i> equals or exceeds <see cref="Count"/>.</para></exception>
        public virtual void RemoveAt(int index)
        {
            if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (index >= _data.Count)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
            Export3DMenuEntry[] items = _data.Items;
            // Count is decremented first, so count is the index of the slot that falls out of use.
            int count       = --_data.Count;
            if (index < count)
                System.Array.Copy(items, index + 1, items, index, count - index);
            // The slot freed at the end is set to null so it no longer holds a reference.
            items[count]      = null;
        }

        /// <summary>Removes a range of elements from the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <param name="index">The zero-based starting index of the range of elements to remove.</param>
        /// <param name="count">The number of elements to remove.</param>
        /// <exception cref="BaseArgumentOutOfRangeException"><para><i>index</i> is negative.</para> <para>- or -</para>
        /// <para><i>count</i> is negative.</para></exception>
        /// <exception cref="ArgumentException"><i>index</i> and <i>count</i> do not denote a valid range in the <see cref="Export3DMenuEntryList"/>.</exception>
        public virtual void RemoveRange(int index, int count)
        {
            if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (count < 0)
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            // This check runs before the early return for zero, so an out-of-range start still
            // throws even when count is 0.
            if (index + count > _data.Count)
                throw new ArgumentException("Arguments denote invalid range of elements.");
            if (count == 0)
                return;
            // After Count is reduced, the items after the removed range move left to fill the gap;
            // for Count 6, index 1 and count 2, slots 3 to 5 move to 1 to 3.
            _data.Count        -= count;
            if (index < _data.Count)
                System.Array.Copy(_data.Items, index + count, _data.Items, index, _data.Count - index);
            // The count slots freed at the new end are set to null.
            System.Array.Clear(_data.Items, _data.Count, count);
        }

        /// <inheritdoc/>
        /// <remarks>Preforms in place reversion of the elements in the list.</remarks>
        public virtual void Reverse()
        {
            // Lists with fewer than two items are left untouched.
            if (_data.Count > 1)
                System.Array.Reverse(_data.Items, 0, _data.Count);
        }

        /// <summary>Reverses the order of the elements in the specified range.</summary>
        /// <param name="index">The zero-based starting index of the range to reverse.</param>
        /// <param name="count">The number of elements in the range to reverse.</param>
        /// <exception cref="BaseArgumentOutOfRangeException"><para><i>index</i> is negative.</para> <para>- or -</para>
        /// <para><i>count</i> is negative.</para></exception>
        /// <exception cref="ArgumentException"><i>index</i> and <i>count</i> do not denote a valid range in the <see cref="Export3DMenuEntryList"/>.</exception>
        /// <remarks>Preforms in place reversion of the elements in the range.</remarks>
        public virtual void Reverse(int index, int count)
        {
            if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (count < 0)
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            if (index + count > _data.Count)
                throw new ArgumentException("Arguments denote invalid range of elements.");
            // A range of zero or one item is left unchanged.
            if (count > 1 && _data.Count > 1)
                System.Array.Reverse(_data.Items, index, count);
        }

        /// <inheritdoc/>
        /// <exception cref="InvalidOperationException">The default <see cref="Comparer"/>.Default
        /// cannot find an implementation of the <see cref="IComparable"/> generic interface
        /// for the source type.</exception>
        /// <remarks>This method uses <see cref="Array"/>.Sort to sort the elements.</remarks>
        public virtual void Sort()
        {
            // Without a comparer, Array.Sort requires the entries to be comparable; if they are
            // not, it throws InvalidOperationException, provided there are at least two items.
            if (_data.Count > 1)
                System.Array.Sort(_data.Items, 0, _data.Count);
        }

        /// <summary>Sorts the elements of the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <param name="comparer">The <see cref="IComparer"/> implementation to use when comparing
        /// elements, or <see langword="null"/> to use the default <see cref="IComparer"/> for the type of element.</param>
        /// <exception cref="InvalidOperationException"><i>comparer</i> is <see langword="null"/>, and the default comparer <see cref="Comparer"/>.Default
        /// cannot find a comparer definition for the source type.</exception>
        /// <remarks>This method uses <see cref="Array"/>.Sort to sort the elements.</remarks>
        public virtual void Sort(IComparer comparer)
        {
            if (_data.Count > 1)
                System.Array.Sort(_data.Items, 0, _data.Count, comparer);
        }

        /// <summary>Sorts the elements of a range of the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <param name="index">The zero-based starting index of the range to sort.</param>
        /// <param name="count">The number of elements in the range to sort.</param>
        /// <param name="comparer">The <see cref="IComparer"/> implementation to use when comparing
        /// elements, or <see langword="null"/> to use the default <see cref="IComparer"/> for the type of element.</param>
        /// <exception cref="BaseArgumentOutOfRangeException"><para><i>index</i> is negative.</para> <para>- or -</para>
        /// <para><i>count</i> is negative.</para></exception>
        /// <exception cref="ArgumentException"><i>index</i> and <i>count</i> do not denote a valid range in the <see cref="Export3DMenuEntryList"/>.</exception>
        /// <exception cref="InvalidOperationException"><i>comparer</i> is <see langword="null"/>, and the default comparer <see cref="Comparer"/>.Default
        /// cannot find a comparer definition for the source type.</exception>
        /// <remarks>This method uses <see cref="Array"/>.Sort to sort the elements.</remarks>
        public virtual void Sort(int index, int count, IComparer comparer)
        {
            if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (count < 0)
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            if (index + count > _data.Count)
                throw new ArgumentException("Arguments denote invalid range of elements.");

            // A range of fewer than two items is never sorted, so the comparer is not called.
            if (count > 1 && _data.Count > 1)
                System.Array.Sort(_data.Items, index, count, comparer);
        }

        /// <summary>Returns a <see cref="Array"/> containing copies of all the elements of the <see cref="Export3DMenuEntryList"/>.</summary>
        public Export3DMenuEntry[] ToArray()
        {
            // The returned array is exactly Count long and is independent of the list's storage.
            Export3DMenuEntry[] arr   = new Export3DMenuEntry[_data.Count];
            System.Array.Copy(_data.Items, arr, _data.Count);
            return arr;
        }

        /// <summary>Sets the <see cref="Capacity"/> to the actual number of elements in the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <remarks>An empty list is reset to the default capacity.</remarks>
        public virtual void TrimToSize()
        {
            // Trimming an empty list sets the capacity to DefaultCapacity instead of zero; see
            // EnsureCapacityEx.
            _data.EnsureCapacityEx(_data.Count);
        }

        /// <summary>Validates that the unique property is still enforced with no collisions.</summary>
        /// <exception cref="InvalidOperationException">The list is not unique.</exception>
        private void Private_ValidateUnique()
        {
            // This does a full scan, costing O(n²) through IndexOf; it runs only when uniqueness
            // is switched on.
            Export3DMenuEntry[] items = _data.Items;

            // start at end and work down, comparing with the first occurrence
            for (int i = _data.Count - 1; i > 0; i--)
            {
                // IndexOf returns the first occurrence, so an earlier match means items[i] is a
                // duplicate. Index 0 needs no check.
                if (IndexOf(items[i]) < i)
                {
                    // This throws InvalidOperationException, while the single-value checks throw
                    // NotSupportedException; callers must expect both.
                    throw new InvalidOperationException("Collection cannot contain duplicate elements.");
                }
            }
        }

        /// <summary>Validates that the unique property is still enforced with no collisions.</summary>
        /// <param name="value">The value to check against.</param>
        /// <exception cref="NotSupportedException">The <i>value</i> collides with an existing element and the collection is unique.</exception>
        private void Private_ValidateUnique(Export3DMenuEntry value)
        {
            /* warning: changes to this method must be done carefully, as it gets called
             * for every add/insert operation */

            if (IndexOf(value) >= 0)
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
        }

        /// <summary>Validates that the unique property is still enforced with no collisions.</summary>
        /// <param name="value">The value to check against.</param>
        /// <param name="index">The zero-based index of the value.</param>
        /// <exception cref="NotSupportedException">The <i>value</i> collides with an existing element and the collection is unique.</exception>
        private void Private_ValidateUnique(Export3DMenuEntry value, int index)
        {
            /* warning: changes to this method must be done carefully, as it gets called
             * for every set operation */

            int currentIndex;
            
            // Every check is a linear IndexOf, so each Add, Insert or set on a unique list costs
            // O(n).
            currentIndex = IndexOf(value);

            // A match at the same index is the value being replaced and does not count as a
            // collision.
            if (currentIndex >= 0 && currentIndex != index)
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");

        }

        /// <summary>Adds the elements of an <see cref="Array"/> to the end of the <see cref="Export3DMenuEntryList"/>.</summary>
        /// <param name="array">The <see cref="Array"/> whose elements should be added to the end of the <see cref="Export3DMenuEntryList"/>.</param>
        /// <param name="count">The number of items to add.</param>
        private void Private_AddRange(Export3DMenuEntry[] array, int count)
        {
            // don't waste time
            if (count == 0)
                return;

            // All duplicates, also within the range, are checked before anything is copied, so a
            // rejected range adds none of its items.
            if (_data.IsUnique)
                // pre-verify duplicates
                for (int i = 0; i < count; i++)
                {
                    Private_ValidateUnique(array[i]);
                    if (System.Array.IndexOf(array, array[i], 0, i) >= 0)
                        throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
                }

            // resize the list
            if (_data.Count + count > _data.Items.Length)
                _data.EnsureCapacity(_data.Count + count);

            // The copy appends after the current items; the capacity check above guarantees there
            // is room.
            System.Array.Copy(array, 0, _data.Items, _data.Count, count);
            // Count is updated only after the copy succeeds.
            _data.Count      += count;
        }

        #endregion

        #region Data

        /// <summary>
        /// Data is the single storage shared by a list, its read-only wrappers and its enumerators.
        /// </summary>
        [System.Serializable()]
        [NineRays.Obfuscator.NotObfuscate()]
        sealed class Data
        {
            #region Constants
            [NineRays.Obfuscator.NotObfuscate()]
            public const int        DefaultCapacity = 16;

            #endregion

            #region Fields
            [NineRays.Obfuscator.NotObfuscate()]
            public Export3DMenuEntry[]  Items;
            [NineRays.Obfuscator.NotObfuscate()]
            public int              Count;
            [NineRays.Obfuscator.NotObfuscate()]
            public bool             IsUnique;

            #endregion

            #region Methods

            /// <summary>Checks if the array is suitable for copying.</summary>
            /// <param name="array">The <see cref="Array"/> to check.</param>
            /// <param name="arrayIndex">An index into the <i>array</i>.</param>
            /// <exception cref="BaseArgumentNullException"><i>array</i> is <see langword="null"/>.</exception>
            /// <exception cref="ArgumentException"><i>array</i> is multi-dimensional.</exception>
            /// <exception cref="BaseArgumentOutOfRangeException"><i>arrayIndex</i> is negative.</exception>
            /// <exception cref="ArgumentException"><i>arrayIndex</i> equals or exceeds the length of <i>array</i>.</exception>
            /// <exception cref="ArgumentException">The length of <i>array</i> is less than the number of elements in the current collection.</exception>
            public void EnsureCopyTo(Array array, int arrayIndex)
            {
                if (array == null)
                    throw new BaseArgumentNullException("array");

                if (array.Rank > 1)
                    throw new ArgumentException("Argument cannot be multidimensional.", "array");

                // A zero-length copy into index 0 is accepted even for an empty target array,
                // which the index checks below would otherwise reject.
                if (arrayIndex == 0 && Count == 0)
                    return; // please see https://connect.microsoft.com/VisualStudio/feedback/details/94556/array-copyto-broken-in-net-2-0

                if (arrayIndex < 0)
                    throw new BaseArgumentOutOfRangeException("arrayIndex", arrayIndex, "Argument cannot be negative.");

                // When Count is above zero, arrayIndex must point inside the target array.
                if (arrayIndex >= array.Length)
                    throw new ArgumentException("Argument must be less than array length.", "arrayIndex");

                // The room left after arrayIndex must hold every item; for a target of length 10,
                // index 7 and Count 4, this throws.
                if (Count > array.Length - arrayIndex)
                    throw new ArgumentException("Argument section must be large enough for collection.", "array");
            }

            /// <summary>Increases the size of the current array to the specified number of elements.</summary>
            public void EnsureCapacity(int min)
            {
                // ensure doubling of size and at least the minimum

                int newCapacity = Items.Length == 0 ? DefaultCapacity : Items.Length * 2;
                // Growth doubles the array but never gives less than min; for a length of 16 and
                // min 40, the new capacity is 40.
                if (newCapacity < min) newCapacity = min;
                // EnsureCapacityEx does the actual resize and keeps the first Count items.
                EnsureCapacityEx(newCapacity);
            }

            /// <summary>Sets the size of the current array to the specified number of elements.</summary>
            public void EnsureCapacityEx(int newCapacity)
            {
                // only execute resize if different
                if (newCapacity == Items.Length)
                    return;

                // reset the capacity
                if (newCapacity == 0)
                {
                    // A request for zero capacity gives DefaultCapacity instead, so Items is never
                    // an empty array after this call.
                    Items = new Export3DMenuEntry[DefaultCapacity];
                    return;
                }
                Export3DMenuEntry[] arr  = new Export3DMenuEntry[newCapacity];
                // Only the first Count items are copied; callers keep newCapacity at or above
                // Count.
                System.Array.Copy(Items, arr, Count);
                Items = arr;
            }
            #endregion
        }

        #endregion
        #region Enumerator

        [Serializable()]
        private sealed class Enumerator :
            IEnumerator,
            IExport3DMenuEntryEnumerator
        {
            #region Fields

            private readonly Data               _data;
            private int                 _version;
            private int                 _index;

            #endregion

            #region Methods

            /// <summary>Initializes a new <see cref="Enumerator"/> instance.</summary>
            /// <param name="data">The source data.</param>
            public Enumerator(Data data)
            {
                _data               = data;
                // The enumerator stores Count as its version, so only a change in Count is
                // detected as a modification.
                _version            = data.Count;
                _index              = -1;
            }

            #endregion
            #region Properties
            /// <summary>Gets the element at the current position of the enumerator.</summary>
            /// <exception cref="InvalidOperationException">The enumerator is not positioned in the collection.</exception>
            public Export3DMenuEntry Current
            {
                get
                {
                    // Current throws both before the first MoveNext and after the end is reached.
                    if (_index < 0 || _index >= _data.Count)
                        throw new InvalidOperationException("Enumerator is not on a collection element.");
                    return _data.Items[_index];
                }
            }

            /// <inheritdoc/>
            object IEnumerator.Current
            {
                get { return Current; }
            }
            #endregion

            #region Methods

            /// <inheritdoc/>
            /// <exception cref="InvalidOperationException">Further enumeration is not supported
            /// after the collection has been modified.</exception>
            public bool MoveNext()
            {
                // A change in Count since construction or Reset makes MoveNext throw instead of
                // reading shifted items.
                if (_version != _data.Count)
                    throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
                // Enumeration stops at the Count captured at the start.
                return (++_index < _version);
            }

            /// <inheritdoc/>
            public void Reset()
            {
                // Reset takes the current Count as the new version, so enumeration can start again
                // after a modification.
                _version            = _data.Count;
                _index              = -1;
            }

            #endregion
        }

        #endregion
        #region Wrapper
        /// <summary>
        /// This wrapper blocks every mutating member, but it shares Data, so changes made through
        /// the original list still show through it.
        /// </summary>
        private sealed class ReadOnlyExport3DMenuEntryList :
            Export3DMenuEntryList
        {
            #region Constructors
            public ReadOnlyExport3DMenuEntryList(Data data)
                : base(data)
            {
            }

            #endregion
            #region Methods

            /// <inheritdoc cref="Export3DMenuEntryList.Capacity"/>
            /// <value>Writes are not supported.</value>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override int Capacity
            {
                get { return base.Capacity; }
                // Even a read-only list reports its current capacity; only setting the capacity is
                // blocked.
                set { throw new NotSupportedException("Read-only collections cannot be modified."); }
            }

            /// <inheritdoc/>
            /// <value>This property always returns <see langword="true"/>.</value>
            public override bool IsFixedSize
            {
                get { return true; }
            }

            /// <inheritdoc/>
            /// <value>This property always returns <see langword="true"/>.</value>
            public override bool IsReadOnly
            {
                get { return true; }
            }

            /// <inheritdoc/>
            /// <value>Writes are not supported.</value>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override bool IsUnique
            {
                get { return base.IsUnique; }
                // Reading IsUnique still reports the flag of the shared Data.
                set { throw new NotSupportedException("Read-only collections cannot be modified."); }
            }

            /// <inheritdoc cref="Export3DMenuEntryList.this"/>
            /// <value>Writes are not supported.</value>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override Export3DMenuEntry this[int index]
            {
                get { return base[index]; }
                // Reads still go through the base indexer and its range checks.
                set { throw new NotSupportedException("Read-only collections cannot be modified."); }
            }

            /// <inheritdoc cref="Export3DMenuEntryList.Add"/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override int Add(Export3DMenuEntry value)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc cref="Export3DMenuEntryList.AddRange(Export3DMenuEntryList)"/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void AddRange(Export3DMenuEntryList collection)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

             /// <inheritdoc cref="Export3DMenuEntryList.AddRange(Export3DMenuEntry[])"/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void AddRange(Export3DMenuEntry[] array)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc cref="Export3DMenuEntryList.Clear"/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void Clear()
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc/>
            /// <remarks>Returns a read-only copy of the list.</remarks>
            public override object Clone()
            {
                // The base Clone makes an independent copy of the items, so the wrapper returned
                // here does not share storage with this one.
                Export3DMenuEntryList list  = (Export3DMenuEntryList)base.Clone();
                return new ReadOnlyExport3DMenuEntryList(list._data);
            }

            /// <inheritdoc/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void Insert(int index, Export3DMenuEntry value)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void RemoveAt(int index)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void RemoveRange(int index, int count)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void Reverse()
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc cref="Export3DMenuEntryList"/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void Reverse(int index, int count)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void Sort()
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc cref="Export3DMenuEntryList"/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void Sort(IComparer comparer)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc cref="Export3DMenuEntryList"/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void Sort(int index, int count, IComparer comparer)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <inheritdoc/>
            /// <exception cref="NotSupportedException">Read-only.</exception>
            public override void TrimToSize()
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            #endregion
        }

        #endregion
    }
}
