using System;
using System.Collections;
using System.Text;

namespace Torvolio.PrilaZo.IO
{    
    /// <summary>
    /// Growable array of writers that also acts as the writer registry; Add skips any writer whose
    /// name is already registered.
    /// </summary>
    [Serializable]
    public class WriterList : IWriterList, IWriterCollection, IList, ICollection, IEnumerable, ICloneable
    {
        /// <summary>
        /// Holds all list state so a read-only wrapper can share it and see later changes made
        /// through the original list.
        /// </summary>
        [Serializable()]
        [NineRays.Obfuscator.NotObfuscate]
        private sealed class Data
        {
            /// <summary>
            /// Used when no capacity is given and as the first size a zero-length list grows to.
            /// </summary>
            [NineRays.Obfuscator.NotObfuscate]
            public const int DefaultCapacity = 16;

            [NineRays.Obfuscator.NotObfuscate]
            public IWriter[] Items;                    // Do not rename (binary serialization)
            [NineRays.Obfuscator.NotObfuscate]
            public int Count;                       // Do not rename (binary serialization)
            [NineRays.Obfuscator.NotObfuscate]
            public bool IsUnique;                   // Do not rename (binary serialization)

            // Ensures that target arrays will satisfy capacity and that there are no type mismatches.
            public void CheckTargetArray(Array array, int arrayIndex)
            {
                if (array == null)
                    throw new BaseArgumentNullException("array");
                if (array.Rank > 1)
                    throw new ArgumentException("Argument cannot be multidimensional.", "array");
                if (arrayIndex == 0 && Count == 0)
                {
                    return;
                }
                if (arrayIndex < 0)
                    throw new BaseArgumentOutOfRangeException("arrayIndex", arrayIndex, "Argument cannot be negative.");
                if (arrayIndex >= array.Length)
                    throw new ArgumentException("Argument must be less than array length.", "arrayIndex");
                // Example: Count 3, array length 5, arrayIndex 3 leaves room for only 2 items, so
                // this throws.
                if (Count > array.Length - arrayIndex)
                    throw new ArgumentException("Argument section must be large enough for collection.", "array");
            }

            // Ensures that capacity is at least the given minimum. The capacity is doubled,
            // or set to the specified minimum if that is larger.
            public void EnsureCapacity(int minimum)
            {
                int newCapacity = (Items.Length == 0 ? DefaultCapacity : Items.Length * 2);
                if (newCapacity < minimum)
                    newCapacity = minimum;
                SetCapacity(newCapacity);
            }

            // Sets capacity to a new value.
            public void SetCapacity(int capacity)
            {
                if (capacity == Items.Length)
                {
                    return;
                }
                // A requested capacity of zero gives a 16-slot array rather than an empty one, so
                // TrimToSize on an empty list leaves 16 slots.
                if (capacity == 0)
                {
                    Items = new IWriter[DefaultCapacity];
                    return;
                }
                IWriter[] destinationArray = new IWriter[capacity];
                Array.Copy(Items, destinationArray, Count);
                Items = destinationArray;
            }
        }

        /// <summary>
        /// Snapshot-checking enumerator: it records Count at creation and fails on MoveNext if
        /// Count has changed since.
        /// </summary>
        [Serializable()]
        private sealed class Enumerator : IWriterEnumerator, IEnumerator
        {
            private readonly Data _data;
            private int _count;
            private int _index;

            internal Enumerator(Data data)
            {
                this._data = data;
                this._count = data.Count;
                this._index = -1;
            }

            public IWriter Current
            {
                get
                {
                    // Checks against the live Count, so after a removal Current may throw even
                    // though MoveNext has not run yet.
                    if (_index < 0 || _index >= _data.Count)
                        throw new InvalidOperationException("Enumerator is not on a collection element.");
                    return _data.Items[_index];
                }
            }

            Object IEnumerator.Current
            {
                get { return Current; }
            }

            /// <summary>
            /// Only changes to Count are detected; replacing an item through the indexer, sorting
            /// or reversing goes unnoticed.
            /// </summary>
            public bool MoveNext()
            {
                // Make sure collection not modified.
                if (_count != _data.Count)
                    throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
                return ++_index < _count;
            }

            public void Reset()
            {
                // Reset takes a fresh Count, so an enumerator invalidated by a change can be used
                // again after Reset.
                _count = _data.Count;
                _index = -1;
            }
        }

        /// <summary>
        /// Shares the wrapped list's Data, so changes made through the original list show through;
        /// every mutating override throws.
        /// </summary>
        private sealed class ReadOnlyWriter : WriterList
        {
            public ReadOnlyWriter(Data data) : base(data)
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

            public override IWriter this[int index]
            {
                get { return base[index]; }
                set { throw new NotSupportedException("Read-only collections cannot be modified."); }
            }

            public override int Add(IWriter value)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void AddRange(WriterList collection)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void AddRange(IWriter[] array)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void Clear()
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            /// <summary>
            /// Clones the shared data and wraps the copy, so the clone stays read-only but no
            /// longer follows the original list.
            /// </summary>
            public override object Clone()
            {
                return new ReadOnlyWriter(((WriterList)base.Clone())._data);
            }

            public override void Insert(int index, IWriter value)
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

        [NineRays.Obfuscator.NotObfuscate]
        private readonly Data _data;

        /// <summary>
        /// Used by the read-only wrapper to share an existing Data instance instead of copying it.
        /// </summary>
        private WriterList(Data data)
        {
            _data = data;
        }

        public WriterList()
        {
            _data = new Data();
            _data.Items = new IWriter[Data.DefaultCapacity];
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="WriterList"/> class
        /// with the specified initial capacity.
        /// </summary>
        /// <param name="capacity">The new list's initial capacity.</param>
        /// <remarks> 
        /// The capacity of the collection is the number of elements the collection can hold.
        /// As elements are added to the collection, the capacity is automatically increased as required.
        /// </remarks>
        /// <exception cref="ArgumentOutOfRangeException">Throws if <paramref name="capacity" /> value specified
        /// is less than 0.</exception>
        public WriterList(int capacity)
        {
            if (capacity < 0)
                throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
            _data = new Data();
            // A capacity of 0 gives a zero-length array; the first Add then grows it to
            // DefaultCapacity.
            _data.Items = new IWriter[capacity];
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="WriterList"/> class 
        /// that contains elements copied from the specified <see cref="WriterList"/>.
        /// The new <see cref="WriterList"/> has the same initial capacity as the number 
        /// of elements copied.
        /// </summary>
        /// <param name="collection">The <see cref="WriterList"/>, whose elements are copied to a new <see cref="WriterList"/>. The 
        /// list cannot be a null reference (Nothing in Visual Basic).</param>
        /// <exception cref="ArgumentNullException">Throws if <paramref name="collection"/>
        /// is a null reference (<b>Nothing</b> in Visual Basic).</exception>
        public WriterList(WriterList collection)
        {
            if (collection == null)
                throw new BaseArgumentNullException("collection");
            _data = new Data();
            // Sized exactly to the source count; when the source is empty the array has length 0.
            _data.Items = new IWriter[collection.Count];
            // Only the first Count slots of the source array are copied, so its spare capacity is
            // never read.
            InsertRange(collection._data.Items, collection.Count);
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="WriterList"/> class
        /// that contains elements copied from the specified <see cref="IWriter">writer</see> array.
        /// </summary>
        /// <param name="array">An array of <see cref="IWriter">writer</see> values.</param>
        /// <exception cref="ArgumentNullException">Throws if <paramref name="array"/>
        /// is a null reference (<b>Nothing</b> in Visual Basic).</exception>
        public WriterList(IWriter[] array)
        {
            if (array == null)
                throw new BaseArgumentNullException("array");
            _data = new Data();
            _data.Items = new IWriter[array.Length];
            InsertRange(array, array.Length);
        }

        // Gets or sets the number of elements the collection can hold.
        public virtual int Capacity
        {
            get { return _data.Items.Length; }
            set
            {
                // Shrinking below Count is rejected because SetCapacity copies only Count items
                // and would drop the rest.
                if (value < _data.Count)
                    throw new BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");
                _data.SetCapacity(value);
            }
        }
        // Gets the number of elements contained in the collection.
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
        // Gets a value indicating whether the collection is synchronized (thread-safe).
        public bool IsSynchronized
        {
            get { return false; }
        }
        // Gets or sets a value indicating whether the collection rejects duplicate elements.
        public virtual bool IsUnique
        {
            get { return _data.IsUnique; }
            set
            {
                // Turning uniqueness on checks the current contents first, so the flag is never
                // set on a list that already holds duplicates.
                if (value == _data.IsUnique)
                    return;
                if (value)
                    ValidateUniqueness();
                _data.IsUnique = value;
            }
        }
        public virtual IWriter this[int index]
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
                // The slot being replaced is excluded from the duplicate check, so writing an item
                // back to its own index is allowed.
                if (_data.IsUnique)
                    ValidateUninqueness(value, index);
                _data.Items[index] = value;
            }
        }
        object IList.this[int index]
        {
            get { return this[index]; }
            set { this[index] = (IWriter)value; }
        }
        // Gets an object that can be used to synchronize access to the collection.
        public object SyncRoot
        {
            // Locking on the shared Data also locks a read-only wrapper of the same list, since
            // both return the same object.
            get { return _data; }
        }

        #region Public Methods

        /// <summary>
        /// Adds an object to the end of the <see cref="WriterList"/>.
        /// </summary>
        /// <param name="value">The <see cref="IWriter">writer</see> to 
        /// be added to the end of the <see cref="WriterList"/>.</param>
        /// <returns>
        /// The <see cref="WriterList"/> index at which the value has been added or
        /// <b>-1</b> if a writer with the same name is already contained in the <see cref="WriterList"/>.
        /// </returns>
        public virtual int Add(IWriter value)
        {

            // make sure no writer with this name is registered yet
            if (FindWriter(value.Name) != null)
                return -1;

            if (_data.IsUnique)
                ValidateUninqueness(value);
            int count = _data.Count;
            // Grows only when the array is full; EnsureCapacity usually doubles it, so repeated
            // adds cost amortised constant time.
            if (count == _data.Items.Length)
                _data.EnsureCapacity(count + 1);
            _data.Items[count] = value;
            // Post-increment returns the index the item was stored at, then bumps Count.
            return _data.Count++;
        }
        int IList.Add(object value) { return Add((IWriter)value); }

        /// <summary>
        /// Adds the writers of the specified <see cref="WriterList"/> 
        /// to the end of the <see cref="WriterList"/>.
        /// </summary>
        /// <param name="collection">The <see cref="WriterList"/> whose elements should be
        /// added to the end of the <see cref="WriterList"/>.  The collection itself 
        /// cannot be a null reference (Nothing in Visual Basic).</param>
        /// <exception cref="ArgumentNullException">Throws if <paramref name="collection"/>
        /// is a null reference (<b>Nothing</b> in Visual Basic).</exception>
        /// <exception cref="NotSupportedException">Throws if the list
        /// is made unique by setting 
        /// the <see cref="IsUnique">IsUnique</see> property and the 
        /// <paramref name="collection">specified collection</paramref> contains
        /// duplicate values.</exception>
        /// <remarks>The elements are added to the end of the <see cref="WriterList"/> 
        /// in the same order that they are returned by the enumerator of the 
        /// <paramref name="collection">specified collection</paramref>. 
        /// If the capacity is less than the amount that is required, this function also increases the capacity.
        /// </remarks>
        public virtual void AddRange(WriterList collection)
        {
            // AddRange does not apply the writer-name check that Add uses, so writers with an
            // existing name can be added this way.
            if (collection == null)
                throw new BaseArgumentNullException("collection");
            InsertRange(collection._data.Items, collection.Count);
        }
        /// <summary>
        /// Adds the specified values to the end of the <see cref="WriterList"/>.
        /// </summary>
        /// <param name="array">An array of <see cref="IWriter">writer</see> values to be appended to 
        /// the end of the <see cref="WriterList"/>. The value cannot be a null
        /// reference (Nothing in Visual Basic).</param>
        /// <exception cref="ArgumentNullException">Throws if <paramref name="array"/>
        /// is a null reference (<b>Nothing</b> in Visual Basic).</exception>
        /// <exception cref="NotSupportedException">Throws if the list
        /// is made unique by setting 
        /// the <see cref="IsUnique">IsUnique</see> property and the 
        /// <paramref name="array">specified collection</paramref> contains
        /// duplicate values.</exception>
        /// <remarks>
        /// Adds the specified values to the end of the <see cref="WriterList"/>. If 
        /// <see cref="Capacity" /> is less than the amount that is required, this
        /// property is increased to the required size.
        /// </remarks>
        public virtual void AddRange(IWriter[] array)
        {
            if (array == null)
                throw new BaseArgumentNullException("array");
            InsertRange(array, array.Length);
        }
        /// <summary>
        /// Searches an entire sorted <see cref="WriterList"/> for an 
        /// <see cref="IWriter">writer</see> using the specified comparer and 
        /// returns the zero-based index of the element.
        /// </summary>
        /// <param name="value">The <see cref="IWriter">writer</see> to locate. 
        /// The value can be a null reference (Nothing in Visual Basic).</param>
        /// <param name="comparer">The <see cref="IComparer">IComparer</see> 
        /// implementation to use when comparing elements, or a null reference 
        /// (Nothing in Visual Basic) to use the default comparer that is
        /// the <see cref="IComparable">IComparable</see> implementation of
        /// each element.</param>
        /// <returns>The zero-based index of <paramref name="value">value</paramref> in 
        /// the sorted <see cref="WriterList"/>, if <paramref name="value">value</paramref> 
        /// is found; otherwise, a negative number, which is the bitwise complement of the index of 
        /// the next element that is larger than <paramref name="value">value</paramref> 
        /// or, if there is no larger element, the bitwise complement of <see cref="Count" />.</returns>
        /// <exception cref="InvalidOperationException">Throws if <paramref name="comparer">
        /// comparer</paramref> is a null reference and <paramref name="value">value</paramref>
        /// does not implement the <see cref="IComparable">IComparable</see> interface.</exception>        
        /// <remarks>
        /// The <see cref="WriterList"/> must already be sorted according to 
        /// the <paramref name="comparer">comparer</paramref> implementation; 
        /// otherwise, the result is incorrect.
        /// <para>
        /// Comparing a null reference (Nothing in Visual Basic) to any type is 
        /// allowed by this function and does not generate an exception.  When sorting, a null 
        /// reference is considered to be less than any other object.
        /// </para>
        /// <para>
        /// If value occurs multiple times in the <see cref="WriterList"/>,
        /// one instance of value is found, but there is no guarantee that it is
        /// the first occurance.
        /// </para>
        /// </remarks>
        public int BinarySearch(IWriter value, IComparer comparer)
        {
            // Searches only the first Count slots, so unused trailing nulls do not affect the
            // result.
            return Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
        }
        /// <summary>
        /// Searches a section of the sorted <see cref="WriterList"/> for a 
        /// value using the specified comparer and returns the zero-based 
        /// index of the element.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range to
        /// search.</param>
        /// <param name="count">The length of the range to search.</param>
        /// <param name="value">The <see cref="IWriter">writer</see> to locate. 
        /// The value can be a null reference (Nothing in Visual Basic).</param>
        /// <param name="comparer">The <see cref="IComparer">IComparer</see> 
        /// implementation to use when comparing elements, or a null reference 
        /// (Nothing in Visual Basic) to use the default comparer that is
        /// the <see cref="IComparable">IComparable</see> implementation of
        /// each <see cref="IWriter">writer</see>.</param>
        /// <returns>The zero-based index of <paramref name="value">value</paramref> in 
        /// the sorted <see cref="WriterList"/>, if <paramref name="value">value</paramref> 
        /// is found; otherwise, a negative number, which is the bitwise complement of the index of 
        /// the next element that is larger than <paramref name="value">value</paramref> 
        /// or, if there is no larger element, the bitwise complement of the end of the range.</returns>
        /// <exception cref="ArgumentOutOfRangeException">Throws if <paramref name="index">index</paramref> 
        /// or <paramref name="count">count</paramref> is negative.</exception>
        /// <exception cref="ArgumentException">Throws if <paramref name="index">index</paramref> 
        /// and <paramref name="count">count</paramref> do not specify a valid range in the 
        /// <see cref="WriterList"/>.</exception>
        /// <exception cref="InvalidOperationException">Throws if <paramref name="comparer">
        /// comparer</paramref> is a null reference and <paramref name="value">value</paramref>
        /// does not implement the <see cref="IComparable">IComparable</see> interface.</exception>
        /// <remarks>
        /// The <see cref="WriterList"/> must already be sorted according to 
        /// the <paramref name="comparer">comparer</paramref> implementation; 
        /// otherwise, the result is incorrect.
        /// <para>
        /// Comparing a null reference (Nothing in Visual Basic) to any type is 
        /// allowed by this function and does not generate an exception.  When sorting, a null 
        /// reference is considered to be less than any other object.
        /// </para>
        /// <para>
        /// If <paramref name="value">value</paramref> occurs multiple times in the
        /// <see cref="WriterList"/>, one instance of <paramref name="value">value</paramref>
        /// is found, but there is no guarantee that it is the first occurance.
        /// </para>
        /// </remarks>
        public int BinarySearch(int index, int count, IWriter value, IComparer comparer)
        {
            if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (count < 0)
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            // Example: Count 5, index 3, count 3 reaches slot 6 and is rejected.
            if (index + count > _data.Count)
                throw new ArgumentException("Arguments denote invalid range of elements.");
            return Array.BinarySearch(_data.Items, index, count, value, comparer);
        }
        /// <summary>
        /// Removes all writers from the <see cref="WriterList"/>.
        /// </summary>
        public virtual void Clear()
        {
            if (_data.Count == 0)
            {
                return;
            }
            // Clears the references so removed writers can be garbage collected; the capacity is
            // kept.
            Array.Clear(_data.Items, 0, _data.Count);
            _data.Count = 0;
        }

        /// <summary>
        /// Creates a shallow copy of the <see cref="WriterList"/>.
        /// </summary>
        /// <returns>A new <see cref="WriterList"/> with a shallow copy of the collection data.</returns>
        public virtual object Clone()
        {
            // The clone's capacity equals Count, so cloning an empty list gives a 16-slot array
            // through SetCapacity's zero case.
            WriterList list = new WriterList(_data.Count);
            Array.Copy(_data.Items, 0, list._data.Items, 0, _data.Count);
            list._data.Count = _data.Count;
            list._data.IsUnique = _data.IsUnique;
            return list;
        }
        /// <summary>
        /// Determines whether a writer is in the <see cref="WriterList"/>.
        /// </summary>
        /// <returns><b>true</b> if value is found in the <see cref="WriterList"/>; otherwise, <b>false</b>.</returns>
        /// <param name="value">The writer to locate in the <see cref="WriterList"/>.
        /// The value can be a null reference.</param>
        /// <remarks>
        /// <para>
        /// This method performs a linear search comparing references; therefore, 
        /// this method determines whether value is in the <see cref="WriterList"/> by testing 
        /// whether one or more elements are the same instance as value.
        /// </para>
        /// <para>Comparing a null reference (Nothing in Visual Basic) to any type is 
        /// allowed and does not generate an exception.</para>
        /// </remarks>
        public bool Contains(IWriter value) { return IndexOf(value) >= 0; }
        bool IList.Contains(object value) { return Contains((IWriter)value); }

        /// <summary>
        /// Copies elements of the <see cref="WriterList"/> 
        /// to a one-dimensional array beginning at the start of the array.
        /// </summary>
        /// <param name="array">The destination array for the data copied from 
        /// the <see cref="WriterList"/>.</param>
        /// <exception cref="ArgumentNullException">Throws if 
        /// <paramref name="array">array</paramref> value is a null reference.</exception>
        public void CopyTo(IWriter[] array) { ((ICollection)this).CopyTo(array, 0); }

        /// <summary>
        /// Copies elements of the <see cref="WriterList"/> 
        /// to a one-dimensional array beginning at the specified index of the array.
        /// </summary>
        /// <param name="array">The destination array for the data copied from 
        /// the <see cref="WriterList"/>.</param>
        /// <param name="arrayIndex">The zero-based index in the destination 
        /// array where the first element should be stored.</param>
        /// <exception cref="ArgumentNullException">Throws if 
        /// <paramref name="array">array</paramref> value is a null reference.</exception>
        /// <exception cref="ArgumentOutOfRangeException">Throws if 
        /// <paramref name="arrayIndex">index</paramref> value is less than 0.</exception>
        /// <exception cref="ArgumentException">Throws if <paramref name="arrayIndex">index</paramref>
        /// is not less than the length of the destination array, or if the number of elements in the source is greater than
        /// the available amount of space from arrayIndex to the end of the destination array.</exception>
        public void CopyTo(IWriter[] array, int arrayIndex) { ((ICollection)this).CopyTo(array, arrayIndex); }
        /// <summary>
        /// Validation runs before copying, so a bad target throws without any partial copy.
        /// </summary>
        void ICollection.CopyTo(Array array, int arrayIndex)
        {
            _data.CheckTargetArray(array, arrayIndex);
            Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);

        }
        /// <summary>
        /// Returns an enumerator for the entire <see cref="WriterList">WriterList</see>.
        /// </summary>
        /// <returns>An <see cref="IWriterEnumerator">IWriterEnumerator</see> for the entire <see cref="WriterList">WriterList</see>.</returns>
        public IWriterEnumerator GetEnumerator() { return new Enumerator(_data); }
        IEnumerator IEnumerable.GetEnumerator() { return new Enumerator(_data); }

        /// <summary>
        /// Searches for the specified <see cref="IWriter">writer</see> and returns the zero-based index of the
        /// first occurrence within the entire <see cref="WriterList"/>.
        /// </summary>
        /// <param name="value">The <see cref="IWriter">writer</see> to locate in the <see cref="WriterList"/>. 
        /// The value can be a null reference (Nothing in Visual Basic).</param>
        /// <returns>The zero-based index of the first occurrence of <paramref name="value">value</paramref> 
        /// within the entire <see cref="WriterList"/>, if found; otherwise, -1.
        /// </returns>
        /// <remarks>
        /// This method performs a linear search comparing references; therefore, this method 
        /// determines whether value is in the <see cref="WriterList"/> by testing whether one 
        /// or more elements are the same instance as value. The method returns the index of 
        /// the first such occurrence, if any are found, in the <see cref="WriterList"/>.
        /// 
        /// <para>Comparing a null reference (Nothing in Visual Basic) to any type is 
        /// allowed and does not generate an exception.</para>
        /// </remarks>
        public int IndexOf(IWriter value)
        {
            // Matches by reference, not by name; two different writer objects with the same name
            // are both found as distinct.
            int size = _data.Count;
            IWriter[] items = _data.Items;
            if (value == null)
            {
                for (int i = 0; i < size; i++)
                {
                    if (items[i] == null)
                    {
                        return i;
                    }
                }
                return -1;
            }
            for (int j = 0; j < size; j++)
            {
                if (value == items[j])
                {
                    return j;
                }
            }
            return -1;
        }
        int IList.IndexOf(object value) { return IndexOf((IWriter)value); }

        /// <summary>
        /// Inserts an <see cref="IWriter">writer</see> into the <see cref="WriterList"/> 
        /// at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which value should 
        /// be inserted.</param>
        /// <param name="value">The <see cref="IWriter">writer</see> to insert.  The
        /// value can be a null reference (Nothing in Visual Basic).</param>
        /// <exception cref="ArgumentOutOfRangeException">Throws if 
        /// <paramref name="index">index</paramref> value is less than 0 or greater than
        /// <see cref="Count"/>.</exception>
        /// <exception cref="NotSupportedException">
        /// Throws if the list is unique and value is already contained 
        /// in the <see cref="WriterList"/>
        /// </exception>
        /// <remarks>The writer previously at the specified index and all elements
        /// after it are moved one position forward and the new writer is
        /// inserted into the specified index position.
        /// </remarks>
        public virtual void Insert(int index, IWriter value)
        {
            int size = _data.Count;
            if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (index > size)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");
            if (_data.IsUnique)
                ValidateUninqueness(value);
            if (size == _data.Items.Length)
                _data.EnsureCapacity(size + 1);
            // Shifts the tail up by one before writing; inserting at Count appends without any
            // shift.
            if (index < size)
                Array.Copy(_data.Items, index, _data.Items, index + 1, size - index);
            _data.Items[index] = value;
            _data.Count++;
        }
        void IList.Insert(int index, object value) { Insert(index, (IWriter)value); }

        /// <summary>
        /// Returns a read-only <see cref="WriterList">WriterList</see> wrapper for the specified 
        /// <see cref="WriterList">list</see>.
        /// </summary>
        /// <param name="collection">A <see cref="WriterList">WriterList</see> to wrap.</param>
        /// <returns>A read-only <see cref="WriterList">WriterList</see> wrapper around <paramref name="collection">data</paramref>.</returns>
        /// <exception cref="ArgumentNullException">Throws if collection is a null reference.</exception>
        public static WriterList ReadOnly(WriterList collection)
        {
            if (collection == null)
                throw new BaseArgumentNullException("collection");
            // The wrapper shares the collection's data rather than copying it.
            return new ReadOnlyWriter(collection._data);
        }
        /// <summary>
        /// Removes the first occurrence of a specific writer from 
        /// the <see cref="WriterList"/>.
        /// </summary>
        /// <param name="value">The writer to remove from 
        /// the <see cref="WriterList"/>.  The value can be a null 
        /// reference (Nothing in Visual Basic).</param>
        /// <remarks>If the object is found in the <see cref="WriterList"/>, 
        /// the first occurrence is removed from the <see cref="WriterList"/>.
        /// </remarks>
        public void Remove(IWriter value)
        {
            int index = IndexOf(value);
            if (index >= 0)
                RemoveAt(index);
        }
        void IList.Remove(object value) { Remove((IWriter)value); }

        /// <summary>
        /// Removes the element at the specified index of 
        /// the <see cref="WriterList"/>.
        /// </summary>
        /// <param name="index">The zero-based index of the element to remove.</param>
        /// <exception cref="ArgumentOutOfRangeException">Throws if 
        /// <paramref name="index">index</paramref> value is less than 0 or not less than
        /// the <see cref="Count"/> of the <see cref="WriterList"/>.</exception>
        /// <remarks>After this method is called, any elements after index
        /// are pulled forward to fill in the space left. 
        /// </remarks>
        public virtual void RemoveAt(int index)
        {
            if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (index >= _data.Count)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
            // Count is decremented first, so size is the index of the last valid slot after the
            // removal.
            int size = --_data.Count;
            IWriter[] data = _data.Items;
            if (index < size)
                Array.Copy(data, index + 1, data, index, size - index);
            // Clear the internal array element at size, which now contains a duplicate.
            // This is required to allow the GC to cleanup any potentially left over data.
            data[size] = default(IWriter);
        }
        /// <summary>
        /// Removes a range of elements from the <see cref="WriterList"/>.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range of elements to remove.</param>
        /// <param name="count">The number of elements to remove.</param>
        /// <exception cref="ArgumentOutOfRangeException">Throws if <paramref name="index">index</paramref> 
        /// or <paramref name="count">count</paramref> is negative.</exception>
        /// <exception cref="ArgumentException">Throws if <paramref name="index">index</paramref> 
        /// and <paramref name="count">count</paramref> do not specify a valid range in the 
        /// <see cref="WriterList">WriterList</see>.</exception>
        public virtual void RemoveRange(int index, int count)
        {
            if (index < 0) 
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (count < 0) 
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            if (index + count > _data.Count) 
                throw new ArgumentException("Arguments denote invalid range of elements.");
            if (count == 0) 
                return;
            // Example: Count 6, index 1, count 2 gives Count 4; slots 3-5 move to 1-3, then slots
            // 4-5 are cleared.
            _data.Count -= count;
            if (index < _data.Count)
                Array.Copy(_data.Items, index + count, _data.Items, index, _data.Count - index);
            Array.Clear(_data.Items, _data.Count, count);
        }
        // Reverses the order of the elements in the entire <see cref="WriterList">list</see>.
        public virtual void Reverse()
        {
            if (_data.Count > 1)
                Array.Reverse(_data.Items, 0, _data.Count);
        }
        /// <summary>
        /// Reverses the order of the elements in the specified range.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range to reverse.</param>
        /// <param name="count">The number of elements in the range to reverse.</param>
        /// <exception cref="ArgumentOutOfRangeException">Throws if <paramref name="index">index</paramref> 
        /// or <paramref name="count">count</paramref> is negative.</exception>
        /// <exception cref="ArgumentException">Throws if <paramref name="index">index</paramref> 
        /// and <paramref name="count">count</paramref> do not specify a valid range in the 
        /// <see cref="WriterList">WriterList</see>.</exception>
        public virtual void Reverse(int index, int count)
        {
            if (index < 0) 
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (count < 0) 
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            if (index + count > _data.Count) 
                throw new ArgumentException("Arguments denote invalid range of elements.");
            // Ranges of 0 or 1 items are left as they are.
            if (count > 1 && _data.Count > 1)
                Array.Reverse(_data.Items, index, count);
        }
        // Sorts the elements in the entire <see cref="WriterList">WriterList</see>.
        public virtual void Sort()
        {
            if (_data.Count > 1)
                Array.Sort(_data.Items, 0, _data.Count);
        }
        /// <summary>
        /// Sorts the elements in the entire <see cref="WriterList">WriterList</see> using 
        /// the specified comparer.
        /// </summary>
        /// <param name="comparer">The <see cref="IComparer">IComparer</see> 
        /// implementation to use when comparing elements, or a null reference 
        /// (Nothing in Visual Basic) to use the default comparer that is
        /// the <see cref="IComparable">IComparable</see> implementation of
        /// each <see cref="IWriter">writer</see>.</param>
        /// <exception cref="InvalidOperationException">Throws if <paramref name="comparer">
        /// comparer</paramref> is a null reference and an element
        /// does not implement the <see cref="IComparable">IComparable</see> interface.</exception>
        /// <exception cref="ArgumentException">Throws if the implementation 
        /// of <paramref name="comparer">comparer</paramref> caused an error during the sort. For example,
        /// <paramref name="comparer">comparer</paramref> might not return 0 when comparing an item with itself
        /// or <paramref name="comparer">comparer</paramref> might not return consistent results for the same
        /// pair of elements when it is called at different times.</exception>
        /// <remarks>
        /// If <paramref name="comparer">comparer</paramref> is a null reference (Nothing in Visual Basic),
        /// the default comparer <see cref="Comparer.Default"/> is used.
        /// <para>
        /// Creating an <paramref name="comparer">comparer</paramref> that ignores case can change the 
        /// sort order.
        /// </para>
        /// </remarks>
        public virtual void Sort(IComparer comparer)
        {
            if (_data.Count > 1)
                Array.Sort(_data.Items, 0, _data.Count, comparer);
        }
        /// <summary>
        /// Sorts the elements in a range of elements in <see cref="WriterList">WriterList</see> 
        /// using the specified comparer.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range to sort.</param>
        /// <param name="count">The length of the range to sort.</param>
        /// <param name="comparer">The <see cref="IComparer">IComparer</see> 
        /// implementation to use when comparing elements, or a null reference 
        /// (Nothing in Visual Basic) to use the default comparer that is
        /// the <see cref="IComparable">IComparable</see> implementation of
        /// each <see cref="IWriter">writer</see>.</param>
        /// <exception cref="InvalidOperationException">Throws if <paramref name="comparer">
        /// comparer</paramref> is a null reference and an element
        /// does not implement the <see cref="IComparable">IComparable</see> interface.</exception>
        /// <exception cref="ArgumentException">Throws if <paramref name="index">index</paramref> 
        /// and <paramref name="count">count</paramref> do not specify a valid range in the 
        /// <see cref="WriterList">WriterList</see>, or if the implementation 
        /// of <paramref name="comparer">comparer</paramref> caused an error during the sort. For example,
        /// <paramref name="comparer">comparer</paramref> might not return 0 when comparing an item with itself
        /// or <paramref name="comparer">comparer</paramref> might not return consistent results for the same
        /// pair of elements when it is called at different times.</exception>
        /// <exception cref="ArgumentOutOfRangeException">Throws if <paramref name="index">index</paramref> 
        /// or <paramref name="count">count</paramref> is negative.</exception>
        /// <remarks>
        /// If <paramref name="comparer">comparer</paramref> is a null reference (Nothing in Visual Basic),
        /// the default comparer <see cref="Comparer.Default"/> is used.
        /// <para>
        /// Creating an <paramref name="comparer">comparer</paramref> that ignores case can change the 
        /// sort order.
        /// </para>
        /// </remarks>
        public virtual void Sort(int index, int count, IComparer comparer)
        {
            if (index < 0) 
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            if (count < 0) 
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            if (index + count > _data.Count) 
                throw new ArgumentException("Arguments denote invalid range of elements.");
            if (count > 1 && _data.Count > 1)
                Array.Sort(_data.Items, index, count, comparer);
        }
        /// <summary>
        /// Copies the elements of the <see cref="WriterList">list</see> to a new 
        /// <see cref="IWriter">writer</see> array.
        /// </summary>
        /// <returns>An array of <see cref="IWriter">writer</see> values containing copies of the 
        /// elements of the <see cref="WriterList">list</see>.</returns>
        public IWriter[] ToArray()
        {
            IWriter[] array = new IWriter[_data.Count];
            Array.Copy(_data.Items, array, _data.Count);
            return array;
        }
        /// <summary>
        /// Sets the capacity to the actual number of elements in the 
        /// <see cref="WriterList">list</see>.
        /// </summary>
        /// <remarks>
        /// This method can be used to minimize a list's memory overhead if no 
        /// new elements will be added to the collection.
        /// </remarks>
        public virtual void TrimToSize()
        {
            _data.SetCapacity(_data.Count);
        }
        #endregion

        #region IWriterList members

        /// <summary>
        /// Composes a file save filter for the file types of the
        /// registered writers to be used in common dialogs.
        /// </summary>
        /// <param name="addAllFilesFilter">Specifies whether
        /// to add an "All files" filter to the result.</param>
        /// <returns>The composed file save filter.</returns>
        public string ComposeSaveFilter(bool addAllFilesFilter)
        {
            // Builds the Windows Forms filter format "Description|*.ext1;*.ext2|...", one pair per
            // file type that has extensions.
            int size = _data.Count;
            IWriter[] items = _data.Items;
            StringBuilder result = new StringBuilder();
            int ftd = 0;
            for (int i = 0; i < size; i++)
            {
                // Null writers and writers without file types are skipped rather than failing the
                // whole filter.
                if (items[i] == null || items[i].SupportedFileTypes == null)
                    continue;

                foreach (IFileTypeDescription fileTypeDescription in items[i].SupportedFileTypes)
                {
                    string[] ftdExtensions = fileTypeDescription.Extensions;
                    // File types without extensions are skipped and not counted, so no empty
                    // pattern is emitted.
                    if (ftdExtensions == null || ftdExtensions.Length == 0)
                        continue;

                    // A separator is placed only between pairs, so the result never starts or ends
                    // with "|".
                    if (ftd != 0)
                        result.Append("|");
                    ftd++;
                    result.Append(fileTypeDescription.Description);
                    result.Append("|");
                    for (int j = 0; j < ftdExtensions.Length; j++)
                    {
                        // Extensions are assumed to include their dot, so ".dxf" becomes "*.dxf".
                        result.Append(j == 0 ? "*" : ";*");
                        result.Append(ftdExtensions[j]);
                    }
                }
            }

            // add All Files filter
            if (addAllFilesFilter)
            {
                // With no writers, the result is just the All Files pair and has no leading
                // separator.
                if (ftd != 0) result.Append("|");
                result.Append(ResourceHelper.GetString("strAllFilesFilterText"));
                result.Append("|*.*");
            }

            return result.ToString();
        }
        /// <summary>
        /// Searches for a writer with the specified name and returns 
        /// the first occurrence within the entire <see cref="WriterList"/>.
        /// </summary>
        /// <param name="writerName">The name of the writer to locate in the <see cref="WriterList"/>.</param>
        /// <returns>The first writer with the specified
        /// <paramref name="writerName"/> within the entire <see cref="WriterList"/>, if found; 
        /// otherwise, a null reference. A null or empty name also yields a null reference.
        /// </returns>
        public IWriter FindWriter(string writerName)
        {
            // Names are compared case-sensitively and ordinally; null or empty never matches.
            if (writerName == null || writerName.Length == 0)
                return null;

            int size = _data.Count;
            IWriter[] items = _data.Items;
            for (int i = 0; i < size; i++)
                if (items[i] != null && items[i].Name == writerName)
                    return items[i];

            return null;
        }
        /// <summary>
        /// Registers a writer.
        /// </summary>
        /// <param name="writer">The writer to register.</param>
        public void RegisterWriter(IWriter writer)
        {
            if (writer == null)
                throw new BaseArgumentNullException("writer");
            // Registering a name that is already present is silently ignored; the existing writer
            // stays.
            if (FindWriter(writer.Name) != null)
                return;
            Add(writer);
        }
        /// <summary>
        /// Unregisters a writer that is already registered and returns 
        /// a reference to it.
        /// </summary>
        /// <param name="writerName">The name of the writer to unregister.</param>
        /// <returns>The unregistered writer or a null reference if there is no 
        /// writer with this name.</returns>
        public IWriter UnregisterWriter(string writerName)
        {
            // An empty name is also reported as a null argument.
            if (writerName == null || writerName.Length == 0)
                throw new BaseArgumentNullException("writerName");
            IWriter writer = FindWriter(writerName);
            if (writer == null)
                return null;
            // Removes by reference the writer found by name, which is its first occurrence.
            Remove(writer);
            return writer;
        }
        #endregion

        #region Misc

        /// <summary>
        /// Copies the first arrayCount items of array to the end of the list.
        /// </summary>
        private void InsertRange(IWriter[] array, int arrayCount)
        {
            if (arrayCount == 0)
                return;
            // The uniqueness check walks the first arrayCount items, each against the list and
            // against the items before it in the range.
            if (_data.IsUnique)
                for (int i = 0; i < arrayCount; i++)
                {
                    ValidateUninqueness(array[i]);
                    if (Array.IndexOf(array, array[i], 0, i) >= 0)
                        throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
                }
            // Grows once for the whole range rather than once per item.
            if (_data.Count + arrayCount > _data.Items.Length)
                _data.EnsureCapacity(_data.Count + arrayCount);
            Array.Copy(array, 0, _data.Items, _data.Count, arrayCount);
            _data.Count += arrayCount;
        }

        /// <summary>
        /// Walks from the end; an item whose first index is below its own index has an earlier
        /// duplicate.
        /// </summary>
        private void ValidateUniqueness()
        {
            IWriter[] items = _data.Items;
            for (int i = _data.Count - 1; i > 0; i--)
                if (IndexOf(items[i]) < i)
                    throw new InvalidOperationException("Collection cannot contain duplicate elements.");
        }

        private void ValidateUninqueness(IWriter value)
        {
            int index = IndexOf(value);
            if (index >= 0)
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
        }

        /// <summary>
        /// Used by the indexer setter so the item already at valueIndex does not count as a
        /// duplicate of itself.
        /// </summary>
        private void ValidateUninqueness(IWriter value, int valueIndex)
        {
            int index = IndexOf(value);
            if (index >= 0 && index != valueIndex)
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
        }

        #endregion        
    }
}
