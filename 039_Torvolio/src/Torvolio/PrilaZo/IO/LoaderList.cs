using System;
using System.Collections;
using System.Text;

namespace Torvolio.PrilaZo.IO
{    
    /// <summary>
    /// Growable array of loaders that also acts as the loader registry; Add skips any loader whose
    /// name is already registered.
    /// </summary>
    [Serializable]
    public class LoaderList : ILoaderList, ILoaderCollection, IList, ICollection, IEnumerable, ICloneable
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
            public ILoader[] Items;                    // Do not rename (binary serialization)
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
                    Items = new ILoader[DefaultCapacity];
                    return;
                }
                ILoader[] destinationArray = new ILoader[capacity];
                Array.Copy(Items, destinationArray, Count);
                Items = destinationArray;
            }
        }

        /// <summary>
        /// Snapshot-checking enumerator: it records Count at creation and fails on MoveNext if
        /// Count has changed since.
        /// </summary>
        [Serializable()]
        private sealed class Enumerator : ILoaderEnumerator, IEnumerator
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

            public ILoader Current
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
        private sealed class ReadOnlyLoader : LoaderList
        {
            public ReadOnlyLoader(Data data) : base(data)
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

            public override ILoader this[int index]
            {
                get { return base[index]; }
                set { throw new NotSupportedException("Read-only collections cannot be modified."); }
            }

            public override int Add(ILoader value)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void AddRange(LoaderList collection)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void AddRange(ILoader[] array)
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
                return new ReadOnlyLoader(((LoaderList)base.Clone())._data);
            }

            public override void Insert(int index, ILoader value)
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
        private LoaderList(Data data)
        {
            _data = data;
        }

        public LoaderList()
        {
            _data = new Data();
            _data.Items = new ILoader[Data.DefaultCapacity];
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="LoaderList"/> class
        /// with the specified initial capacity.
        /// </summary>
        /// <param name="capacity">The new list's initial capacity.</param>
        /// <remarks> 
        /// The capacity of the collection is the number of elements the collection can hold.
        /// As elements are added to the collection, the capacity is automatically increased as required.
        /// </remarks>
        /// <exception cref="ArgumentOutOfRangeException">Throws if <paramref name="capacity" /> value specified
        /// is less than 0.</exception>
        public LoaderList(int capacity)
        {
            if (capacity < 0)
                throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
            _data = new Data();
            // A capacity of 0 gives a zero-length array; the first Add then grows it to
            // DefaultCapacity.
            _data.Items = new ILoader[capacity];
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="LoaderList"/> class 
        /// that contains elements copied from the specified <see cref="LoaderList"/>.
        /// The new <see cref="LoaderList"/> has the same initial capacity as the number 
        /// of elements copied.
        /// </summary>
        /// <param name="collection">The <see cref="LoaderList"/>, whose elements are copied to a new <see cref="LoaderList"/>. The 
        /// list cannot be a null reference (Nothing in Visual Basic).</param>
        /// <exception cref="ArgumentNullException">Throws if <paramref name="collection"/>
        /// is a null reference (<b>Nothing</b> in Visual Basic).</exception>
        public LoaderList(LoaderList collection)
        {
            if (collection == null)
                throw new BaseArgumentNullException("collection");
            _data = new Data();
            // Sized exactly to the source count; when the source is empty the array has length 0.
            _data.Items = new ILoader[collection.Count];
            // Only the first Count slots of the source array are copied, so its spare capacity is
            // never read.
            InsertRange(collection._data.Items, collection.Count);
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="LoaderList"/> class
        /// that contains elements copied from the specified <see cref="ILoader">loader</see> array.
        /// </summary>
        /// <param name="array">An array of <see cref="ILoader">loader</see> values.</param>
        /// <exception cref="ArgumentNullException">Throws if <paramref name="array"/>
        /// is a null reference (<b>Nothing</b> in Visual Basic).</exception>
        public LoaderList(ILoader[] array)
        {
            if (array == null)
                throw new BaseArgumentNullException("array");
            _data = new Data();
            _data.Items = new ILoader[array.Length];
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
        public virtual ILoader this[int index]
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
            set { this[index] = (ILoader)value; }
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
        /// Adds an object to the end of the <see cref="LoaderList"/>.
        /// </summary>
        /// <param name="value">The <see cref="ILoader">loader</see> to 
        /// be added to the end of the <see cref="LoaderList"/>.</param>
        /// <returns>
        /// The <see cref="LoaderList"/> index at which the value has been added or
        /// <b>-1</b> if a loader with the same name is already contained in the <see cref="LoaderList"/>.
        /// </returns>
        public virtual int Add(ILoader value)
        {

            // make sure no loader with this name is registered yet
            if (FindLoader(value.Name) != null)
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
        int IList.Add(object value) { return Add((ILoader)value); }

        /// <summary>
        /// Adds the loaders of the specified <see cref="LoaderList"/> 
        /// to the end of the <see cref="LoaderList"/>.
        /// </summary>
        /// <param name="collection">The <see cref="LoaderList"/> whose elements should be
        /// added to the end of the <see cref="LoaderList"/>.  The collection itself 
        /// cannot be a null reference (Nothing in Visual Basic).</param>
        /// <exception cref="ArgumentNullException">Throws if <paramref name="collection"/>
        /// is a null reference (<b>Nothing</b> in Visual Basic).</exception>
        /// <exception cref="NotSupportedException">Throws if the list
        /// is made unique by setting 
        /// the <see cref="IsUnique">IsUnique</see> property and the 
        /// <paramref name="collection">specified collection</paramref> contains
        /// duplicate values.</exception>
        /// <remarks>The elements are added to the end of the <see cref="LoaderList"/> 
        /// in the same order that they are returned by the enumerator of the 
        /// <paramref name="collection">specified collection</paramref>. 
        /// If the capacity is less than the amount that is required, this function also increases the capacity.
        /// </remarks>
        public virtual void AddRange(LoaderList collection)
        {
            // AddRange does not apply the loader-name check that Add uses, so loaders with an
            // existing name can be added this way.
            if (collection == null)
                throw new BaseArgumentNullException("collection");
            InsertRange(collection._data.Items, collection.Count);
        }
        /// <summary>
        /// Adds the specified values to the end of the <see cref="LoaderList"/>.
        /// </summary>
        /// <param name="array">An array of <see cref="ILoader">loader</see> values to be appended to 
        /// the end of the <see cref="LoaderList"/>. The value cannot be a null
        /// reference (Nothing in Visual Basic).</param>
        /// <exception cref="ArgumentNullException">Throws if <paramref name="array"/>
        /// is a null reference (<b>Nothing</b> in Visual Basic).</exception>
        /// <exception cref="NotSupportedException">Throws if the list
        /// is made unique by setting 
        /// the <see cref="IsUnique">IsUnique</see> property and the 
        /// <paramref name="array">specified collection</paramref> contains
        /// duplicate values.</exception>
        /// <remarks>
        /// Adds the specified values to the end of the <see cref="LoaderList"/>. If 
        /// <see cref="Capacity" /> is less than the amount that is required, this
        /// property is increased to the required size.
        /// </remarks>
        public virtual void AddRange(ILoader[] array)
        {
            if (array == null)
                throw new BaseArgumentNullException("array");
            InsertRange(array, array.Length);
        }
        /// <summary>
        /// Searches an entire sorted <see cref="LoaderList"/> for an 
        /// <see cref="ILoader">loader</see> using the specified comparer and 
        /// returns the zero-based index of the element.
        /// </summary>
        /// <param name="value">The <see cref="ILoader">loader</see> to locate. 
        /// The value can be a null reference (Nothing in Visual Basic).</param>
        /// <param name="comparer">The <see cref="IComparer">IComparer</see> 
        /// implementation to use when comparing elements, or a null reference 
        /// (Nothing in Visual Basic) to use the default comparer that is
        /// the <see cref="IComparable">IComparable</see> implementation of
        /// each element.</param>
        /// <returns>The zero-based index of <paramref name="value">value</paramref> in 
        /// the sorted <see cref="LoaderList"/>, if <paramref name="value">value</paramref> 
        /// is found; otherwise, a negative number, which is the bitwise complement of the index of 
        /// the next element that is larger than <paramref name="value">value</paramref> 
        /// or, if there is no larger element, the bitwise complement of <see cref="Count" />.</returns>
        /// <exception cref="InvalidOperationException">Throws if <paramref name="comparer">
        /// comparer</paramref> is a null reference and <paramref name="value">value</paramref>
        /// does not implement the <see cref="IComparable">IComparable</see> interface.</exception>        
        /// <remarks>
        /// The <see cref="LoaderList"/> must already be sorted according to 
        /// the <paramref name="comparer">comparer</paramref> implementation; 
        /// otherwise, the result is incorrect.
        /// <para>
        /// Comparing a null reference (Nothing in Visual Basic) to any type is 
        /// allowed by this function and does not generate an exception.  When sorting, a null 
        /// reference is considered to be less than any other object.
        /// </para>
        /// <para>
        /// If value occurs multiple times in the <see cref="LoaderList"/>,
        /// one instance of value is found, but there is no guarantee that it is
        /// the first occurance.
        /// </para>
        /// </remarks>
        public int BinarySearch(ILoader value, IComparer comparer)
        {
            // Searches only the first Count slots, so unused trailing nulls do not affect the
            // result.
            return Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
        }
        /// <summary>
        /// Searches a section of the sorted <see cref="LoaderList"/> for a 
        /// value using the specified comparer and returns the zero-based 
        /// index of the element.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range to
        /// search.</param>
        /// <param name="count">The length of the range to search.</param>
        /// <param name="value">The <see cref="ILoader">loader</see> to locate. 
        /// The value can be a null reference (Nothing in Visual Basic).</param>
        /// <param name="comparer">The <see cref="IComparer">IComparer</see> 
        /// implementation to use when comparing elements, or a null reference 
        /// (Nothing in Visual Basic) to use the default comparer that is
        /// the <see cref="IComparable">IComparable</see> implementation of
        /// each <see cref="ILoader">loader</see>.</param>
        /// <returns>The zero-based index of <paramref name="value">value</paramref> in 
        /// the sorted <see cref="LoaderList"/>, if <paramref name="value">value</paramref> 
        /// is found; otherwise, a negative number, which is the bitwise complement of the index of 
        /// the next element that is larger than <paramref name="value">value</paramref> 
        /// or, if there is no larger element, the bitwise complement of the end of the range.</returns>
        /// <exception cref="ArgumentOutOfRangeException">Throws if <paramref name="index">index</paramref> 
        /// or <paramref name="count">count</paramref> is negative.</exception>
        /// <exception cref="ArgumentException">Throws if <paramref name="index">index</paramref> 
        /// and <paramref name="count">count</paramref> do not specify a valid range in the 
        /// <see cref="LoaderList"/>.</exception>
        /// <exception cref="InvalidOperationException">Throws if <paramref name="comparer">
        /// comparer</paramref> is a null reference and <paramref name="value">value</paramref>
        /// does not implement the <see cref="IComparable">IComparable</see> interface.</exception>
        /// <remarks>
        /// The <see cref="LoaderList"/> must already be sorted according to 
        /// the <paramref name="comparer">comparer</paramref> implementation; 
        /// otherwise, the result is incorrect.
        /// <para>
        /// Comparing a null reference (Nothing in Visual Basic) to any type is 
        /// allowed by this function and does not generate an exception.  When sorting, a null 
        /// reference is considered to be less than any other object.
        /// </para>
        /// <para>
        /// If <paramref name="value">value</paramref> occurs multiple times in the
        /// <see cref="LoaderList"/>, one instance of <paramref name="value">value</paramref>
        /// is found, but there is no guarantee that it is the first occurance.
        /// </para>
        /// </remarks>
        public int BinarySearch(int index, int count, ILoader value, IComparer comparer)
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
        /// Removes all loaders from the <see cref="LoaderList"/>.
        /// </summary>
        public virtual void Clear()
        {
            if (_data.Count == 0)
            {
                return;
            }
            // Clears the references so removed loaders can be garbage collected; the capacity is
            // kept.
            Array.Clear(_data.Items, 0, _data.Count);
            _data.Count = 0;
        }

        /// <summary>
        /// Creates a shallow copy of the <see cref="LoaderList"/>.
        /// </summary>
        /// <returns>A new <see cref="LoaderList"/> with a shallow copy of the collection data.</returns>
        public virtual object Clone()
        {
            // The clone's capacity equals Count, so cloning an empty list gives a 16-slot array
            // through SetCapacity's zero case.
            LoaderList list = new LoaderList(_data.Count);
            Array.Copy(_data.Items, 0, list._data.Items, 0, _data.Count);
            list._data.Count = _data.Count;
            list._data.IsUnique = _data.IsUnique;
            return list;
        }
        /// <summary>
        /// Determines whether a loader is in the <see cref="LoaderList"/>.
        /// </summary>
        /// <returns><b>true</b> if value is found in the <see cref="LoaderList"/>; otherwise, <b>false</b>.</returns>
        /// <param name="value">The loader to locate in the <see cref="LoaderList"/>.
        /// The value can be a null reference.</param>
        /// <remarks>
        /// <para>
        /// This method performs a linear search comparing references; therefore, 
        /// this method determines whether value is in the <see cref="LoaderList"/> by testing 
        /// whether one or more elements are the same instance as value.
        /// </para>
        /// <para>Comparing a null reference (Nothing in Visual Basic) to any type is 
        /// allowed and does not generate an exception.</para>
        /// </remarks>
        public bool Contains(ILoader value) { return IndexOf(value) >= 0; }
        bool IList.Contains(object value) { return Contains((ILoader)value); }

        /// <summary>
        /// Copies elements of the <see cref="LoaderList"/> 
        /// to a one-dimensional array beginning at the start of the array.
        /// </summary>
        /// <param name="array">The destination array for the data copied from 
        /// the <see cref="LoaderList"/>.</param>
        /// <exception cref="ArgumentNullException">Throws if 
        /// <paramref name="array">array</paramref> value is a null reference.</exception>
        public void CopyTo(ILoader[] array) { ((ICollection)this).CopyTo(array, 0); }

        /// <summary>
        /// Copies elements of the <see cref="LoaderList"/> 
        /// to a one-dimensional array beginning at the specified index of the array.
        /// </summary>
        /// <param name="array">The destination array for the data copied from 
        /// the <see cref="LoaderList"/>.</param>
        /// <param name="arrayIndex">The zero-based index in the destination 
        /// array where the first element should be stored.</param>
        /// <exception cref="ArgumentNullException">Throws if 
        /// <paramref name="array">array</paramref> value is a null reference.</exception>
        /// <exception cref="ArgumentOutOfRangeException">Throws if 
        /// <paramref name="arrayIndex">index</paramref> value is less than 0.</exception>
        /// <exception cref="ArgumentException">Throws if <paramref name="arrayIndex">index</paramref>
        /// is not less than the length of the destination array, or if the number of elements in the source is greater than
        /// the available amount of space from arrayIndex to the end of the destination array.</exception>
        public void CopyTo(ILoader[] array, int arrayIndex) { ((ICollection)this).CopyTo(array, arrayIndex); }
        /// <summary>
        /// Validation runs before copying, so a bad target throws without any partial copy.
        /// </summary>
        void ICollection.CopyTo(Array array, int arrayIndex)
        {
            _data.CheckTargetArray(array, arrayIndex);
            Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);

        }
        /// <summary>
        /// Returns an enumerator for the entire <see cref="LoaderList">LoaderList</see>.
        /// </summary>
        /// <returns>An <see cref="ILoaderEnumerator">ILoaderEnumerator</see> for the entire <see cref="LoaderList">LoaderList</see>.</returns>
        public ILoaderEnumerator GetEnumerator() { return new Enumerator(_data); }
        IEnumerator IEnumerable.GetEnumerator() { return new Enumerator(_data); }

        /// <summary>
        /// Searches for the specified <see cref="ILoader">loader</see> and returns the zero-based index of the
        /// first occurrence within the entire <see cref="LoaderList"/>.
        /// </summary>
        /// <param name="value">The <see cref="ILoader">loader</see> to locate in the <see cref="LoaderList"/>. 
        /// The value can be a null reference (Nothing in Visual Basic).</param>
        /// <returns>The zero-based index of the first occurrence of <paramref name="value">value</paramref> 
        /// within the entire <see cref="LoaderList"/>, if found; otherwise, -1.
        /// </returns>
        /// <remarks>
        /// This method performs a linear search comparing references; therefore, this method 
        /// determines whether value is in the <see cref="LoaderList"/> by testing whether one 
        /// or more elements are the same instance as value. The method returns the index of 
        /// the first such occurrence, if any are found, in the <see cref="LoaderList"/>.
        /// 
        /// <para>Comparing a null reference (Nothing in Visual Basic) to any type is 
        /// allowed and does not generate an exception.</para>
        /// </remarks>
        public int IndexOf(ILoader value)
        {
            // Matches by reference, not by name; two different loader objects with the same name
            // are both found as distinct.
            int size = _data.Count;
            ILoader[] items = _data.Items;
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
        int IList.IndexOf(object value) { return IndexOf((ILoader)value); }

        /// <summary>
        /// Inserts an <see cref="ILoader">loader</see> into the <see cref="LoaderList"/> 
        /// at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which value should 
        /// be inserted.</param>
        /// <param name="value">The <see cref="ILoader">loader</see> to insert.  The
        /// value can be a null reference (Nothing in Visual Basic).</param>
        /// <exception cref="ArgumentOutOfRangeException">Throws if 
        /// <paramref name="index">index</paramref> value is less than 0 or greater than
        /// <see cref="Count"/>.</exception>
        /// <exception cref="NotSupportedException">
        /// Throws if the list is unique and value is already contained 
        /// in the <see cref="LoaderList"/>
        /// </exception>
        /// <remarks>The loader previously at the specified index and all elements
        /// after it are moved one position forward and the new loader is
        /// inserted into the specified index position.
        /// </remarks>
        public virtual void Insert(int index, ILoader value)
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
        void IList.Insert(int index, object value) { Insert(index, (ILoader)value); }

        /// <summary>
        /// Returns a read-only <see cref="LoaderList">LoaderList</see> wrapper for the specified 
        /// <see cref="LoaderList">list</see>.
        /// </summary>
        /// <param name="collection">A <see cref="LoaderList">LoaderList</see> to wrap.</param>
        /// <returns>A read-only <see cref="LoaderList">LoaderList</see> wrapper around <paramref name="collection">data</paramref>.</returns>
        /// <exception cref="ArgumentNullException">Throws if collection is a null reference.</exception>
        public static LoaderList ReadOnly(LoaderList collection)
        {
            if (collection == null)
                throw new BaseArgumentNullException("collection");
            // The wrapper shares the collection's data rather than copying it.
            return new ReadOnlyLoader(collection._data);
        }
        /// <summary>
        /// Removes the first occurrence of a specific loader from 
        /// the <see cref="LoaderList"/>.
        /// </summary>
        /// <param name="value">The loader to remove from 
        /// the <see cref="LoaderList"/>.  The value can be a null 
        /// reference (Nothing in Visual Basic).</param>
        /// <remarks>If the object is found in the <see cref="LoaderList"/>, 
        /// the first occurrence is removed from the <see cref="LoaderList"/>.
        /// </remarks>
        public void Remove(ILoader value)
        {
            int index = IndexOf(value);
            if (index >= 0)
                RemoveAt(index);
        }
        void IList.Remove(object value) { Remove((ILoader)value); }

        /// <summary>
        /// Removes the element at the specified index of 
        /// the <see cref="LoaderList"/>.
        /// </summary>
        /// <param name="index">The zero-based index of the element to remove.</param>
        /// <exception cref="ArgumentOutOfRangeException">Throws if 
        /// <paramref name="index">index</paramref> value is less than 0 or not less than
        /// the <see cref="Count"/> of the <see cref="LoaderList"/>.</exception>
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
            ILoader[] data = _data.Items;
            if (index < size)
                Array.Copy(data, index + 1, data, index, size - index);
            // Clear the internal array element at size, which now contains a duplicate.
            // This is required to allow the GC to cleanup any potentially left over data.
            data[size] = default(ILoader);
        }
        /// <summary>
        /// Removes a range of elements from the <see cref="LoaderList"/>.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range of elements to remove.</param>
        /// <param name="count">The number of elements to remove.</param>
        /// <exception cref="ArgumentOutOfRangeException">Throws if <paramref name="index">index</paramref> 
        /// or <paramref name="count">count</paramref> is negative.</exception>
        /// <exception cref="ArgumentException">Throws if <paramref name="index">index</paramref> 
        /// and <paramref name="count">count</paramref> do not specify a valid range in the 
        /// <see cref="LoaderList">LoaderList</see>.</exception>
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
        // Reverses the order of the elements in the entire <see cref="LoaderList">list</see>.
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
        /// <see cref="LoaderList">LoaderList</see>.</exception>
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
        // Sorts the elements in the entire <see cref="LoaderList">LoaderList</see>.
        public virtual void Sort()
        {
            if (_data.Count > 1)
                Array.Sort(_data.Items, 0, _data.Count);
        }
        /// <summary>
        /// Sorts the elements in the entire <see cref="LoaderList">LoaderList</see> using 
        /// the specified comparer.
        /// </summary>
        /// <param name="comparer">The <see cref="IComparer">IComparer</see> 
        /// implementation to use when comparing elements, or a null reference 
        /// (Nothing in Visual Basic) to use the default comparer that is
        /// the <see cref="IComparable">IComparable</see> implementation of
        /// each <see cref="ILoader">loader</see>.</param>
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
        /// Sorts the elements in a range of elements in <see cref="LoaderList">LoaderList</see> 
        /// using the specified comparer.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range to sort.</param>
        /// <param name="count">The length of the range to sort.</param>
        /// <param name="comparer">The <see cref="IComparer">IComparer</see> 
        /// implementation to use when comparing elements, or a null reference 
        /// (Nothing in Visual Basic) to use the default comparer that is
        /// the <see cref="IComparable">IComparable</see> implementation of
        /// each <see cref="ILoader">loader</see>.</param>
        /// <exception cref="InvalidOperationException">Throws if <paramref name="comparer">
        /// comparer</paramref> is a null reference and an element
        /// does not implement the <see cref="IComparable">IComparable</see> interface.</exception>
        /// <exception cref="ArgumentException">Throws if <paramref name="index">index</paramref> 
        /// and <paramref name="count">count</paramref> do not specify a valid range in the 
        /// <see cref="LoaderList">LoaderList</see>, or if the implementation 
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
        /// Copies the elements of the <see cref="LoaderList">list</see> to a new 
        /// <see cref="ILoader">loader</see> array.
        /// </summary>
        /// <returns>An array of <see cref="ILoader">loader</see> values containing copies of the 
        /// elements of the <see cref="LoaderList">list</see>.</returns>
        public ILoader[] ToArray()
        {
            ILoader[] array = new ILoader[_data.Count];
            Array.Copy(_data.Items, array, _data.Count);
            return array;
        }
        /// <summary>
        /// Sets the capacity to the actual number of elements in the 
        /// <see cref="LoaderList">list</see>.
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

        #region ILoaderList members

        /// <summary>
        /// Composes the file open filter with an "All files" filter at its end.
        /// </summary>
        public string ComposeOpenFilter()
        {
            return ComposeOpenFilter(true);
        }

        /// <summary>
        /// Composes a file save filter for the file types of the
        /// registered loaders to be used in common dialogs.
        /// </summary>
        /// <param name="addAllFilesFilter">Specifies whether
        /// to add an "All files" filter to the result.</param>
        /// <returns>The composed file save filter.</returns>
        public string ComposeOpenFilter(bool addAllFilesFilter)
        {
            // Builds the Windows Forms filter format "Description|*.ext1;*.ext2|...", one pair per
            // file type that has extensions.
            int size = _data.Count;
            ILoader[] items = _data.Items;
            StringBuilder result = new StringBuilder();
            int ftd = 0;
            for (int i = 0; i < size; i++)
            {
                // Null loaders and loaders without file types are skipped rather than failing the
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
                // With no loaders, the result is just the All Files pair and has no leading
                // separator.
                if (ftd != 0) result.Append("|");
                result.Append(ResourceHelper.GetString("strAllFilesFilterText"));
                result.Append("|*.*");
            }

            return result.ToString();
        }
        /// <summary>
        /// Searches for a loader with the specified name and returns 
        /// the first occurrence within the entire <see cref="LoaderList"/>.
        /// </summary>
        /// <param name="loaderName">The name of the loader to locate in the <see cref="LoaderList"/>.</param>
        /// <returns>The first loader with the specified
        /// <paramref name="loaderName"/> within the entire <see cref="LoaderList"/>, if found; 
        /// otherwise, a null reference. A null or empty name also yields a null reference.
        /// </returns>
        public ILoader FindLoader(string loaderName)
        {
            // Names are compared case-sensitively and ordinally; null or empty never matches.
            if (loaderName == null || loaderName.Length == 0)
                return null;

            int size = _data.Count;
            ILoader[] items = _data.Items;
            for (int i = 0; i < size; i++)
                if (items[i] != null && items[i].Name == loaderName)
                    return items[i];

            return null;
        }
        /// <summary>
        /// Registers a loader.
        /// </summary>
        /// <param name="loader">The loader to register.</param>
        public void RegisterLoader(ILoader loader)
        {
            if (loader == null)
                throw new BaseArgumentNullException("loader");
            // Registering a name that is already present is silently ignored; the existing loader
            // stays.
            if (FindLoader(loader.Name) != null)
                return;
            Add(loader);
        }
        /// <summary>
        /// Unregisters a loader that is already registered and returns 
        /// a reference to it.
        /// </summary>
        /// <param name="loaderName">The name of the loader to unregister.</param>
        /// <returns>The unregistered loader or a null reference if there is no 
        /// loader with this name.</returns>
        public ILoader UnregisterLoader(string loaderName)
        {
            // An empty name is also reported as a null argument.
            if (loaderName == null || loaderName.Length == 0)
                throw new BaseArgumentNullException("loaderName");
            ILoader loader = FindLoader(loaderName);
            if (loader == null)
                return null;
            // Removes by reference the loader found by name, which is its first occurrence.
            Remove(loader);
            return loader;
        }
        #endregion

        #region Misc

        /// <summary>
        /// Copies the first arrayCount items of array to the end of the list.
        /// </summary>
        private void InsertRange(ILoader[] array, int arrayCount)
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
            ILoader[] items = _data.Items;
            for (int i = _data.Count - 1; i > 0; i--)
                if (IndexOf(items[i]) < i)
                    throw new InvalidOperationException("Collection cannot contain duplicate elements.");
        }

        private void ValidateUninqueness(ILoader value)
        {
            int index = IndexOf(value);
            if (index >= 0)
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
        }

        /// <summary>
        /// Used by the indexer setter so the item already at valueIndex does not count as a
        /// duplicate of itself.
        /// </summary>
        private void ValidateUninqueness(ILoader value, int valueIndex)
        {
            int index = IndexOf(value);
            if (index >= 0 && index != valueIndex)
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
        }

        #endregion        
    }
}
