using System;
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Collections
{
    /// <summary>
    /// Represents a collection of <see cref="IAECModelNode"/> objects.
    /// </summary>
    [Serializable]
    public class AECModelNodeList : IAECModelNodeList, IAECModelNodeCollection, System.Collections.IList, System.Collections.ICollection, System.Collections.IEnumerable, ICloneable
    {
        /// <summary>
        /// The shared data between ranges of collections.
        /// </summary>
        readonly Data _data;

        /// <summary>
        /// Initializes a new instance of the AECModelNodeList class.
        /// </summary>
        private AECModelNodeList(Data data)
        {
            _data = data;
        }

        /// <summary>
        /// Initializes a new instance of the AECModelNodeList class.
        /// </summary>
        public AECModelNodeList()
        {
            _data = new Data();
            // Starts with room for 16 elements, so the first 16 Add calls never reallocate.
            _data.Items = new IAECModelNode[Data.DefaultCapacity];
        }

        /// <summary>
        /// Initializes a new instance of the AECModelNodeList class.
        /// </summary>
        /// <param name="capacity">The number of elements that the new list can initially store.</param>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="capacity"/> is negative.</exception>
        public AECModelNodeList(int capacity)
        {
            if (capacity < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
            }

            _data = new Data();
            // A capacity of zero is allowed here; the first Add then grows the array straight to
            // DefaultCapacity, because EnsureCapacity treats an empty array as a special case.
            _data.Items = new IAECModelNode[capacity];
        }

        /// <summary>
        /// Initializes a new instance of the AECModelNodeList class.
        /// </summary>
        /// <param name="collection">The collection whose elements are copied to the new list.</param>
        /// <exception cref="BaseArgumentNullException"><paramref name="collection"/> is null.</exception>
        public AECModelNodeList(AECModelNodeList collection)
        {
            if (collection == null)
            {
                throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");
            }

            _data = new Data();
            // The new list starts with IsUnique false, so AddRange does no duplicate checks even
            // when the source list is unique. Use Clone to keep that setting.
            _data.Items = new IAECModelNode[collection.Count];
            // Only the first Count slots are copied; spare capacity in the source is not carried
            // over.
            AddRange(collection._data.Items, collection.Count);
        }

        /// <summary>
        /// Initializes a new instance of the AECModelNodeList class.
        /// </summary>
        /// <param name="array">The array whose elements are copied to the new list.</param>
        /// <exception cref="BaseArgumentNullException"><paramref name="array"/> is null.</exception>
        public AECModelNodeList(IAECModelNode[] array)
        {
            if (array == null)
            {
                throw new Torvolio.PrilaZo.BaseArgumentNullException("array");
            }

            _data = new Data();
            _data.Items = new IAECModelNode[array.Length];
            AddRange(array, array.Length);
        }

        /// <summary>
        /// Gets or sets the number of elements contained in the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <value>The number of elements contained in the <see cref="AECModelNodeList"/>.</value>
        /// <exception cref="BaseArgumentOutOfRangeException">The value specified for a set operation is less than Count.</exception>
        public virtual int Capacity
        {
            get { return _data.Items.Length; }
            set
            {
                // Shrinking below Count would drop live elements, so it is refused. Equal to Count
                // is allowed and trims the spare slots.
                if (value < _data.Count)
                {
                    throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");
                }

                _data.SetCapacity(value);
            }
        }

        /// <summary>
        /// Gets the number of elements actuallty contained in the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <value>The number of elements actuallty contained in the <see cref="AECModelNodeList"/>.</value>
        public int Count
        {
            get { return _data.Count; }
        }

        /// <summary>
        /// Gets a value indicating whether the <see cref="AECModelNodeList"/> has a fixed size.
        /// </summary>
        /// <value>true if the <see cref="AECModelNodeList"/> has a fixed size; otherwise, false. The default is false.</value>
        public virtual bool IsFixedSize
        {
            get { return false; }
        }

        /// <summary>
        /// Gets a value indicating whether the <see cref="AECModelNodeList"/> is read-only.
        /// </summary>
        /// <value>true if the <see cref="AECModelNodeList"/> is read-only; otherwise, false. The default is false.</value>
        public virtual bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// No locking is done by this class; callers that share a list across threads must lock
        /// SyncRoot themselves.
        /// </summary>
        public bool IsSynchronized
        {
            get { return false; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the elements contained in the <see cref="AECModelNodeList"/> are unique.
        /// </summary>
        /// <value>true if the elements contained in the <see cref="AECModelNodeList"/> are unique; otherwise, false. The default is false.</value>
        public virtual bool IsUnique
        {
            get { return _data.IsUnique; }
            set
            {
                // Setting the flag to its current value does nothing, so no full scan is run.
                if (value == _data.IsUnique)
                {
                    return;
                }

                // The scan runs before the flag is stored, so if it throws, IsUnique stays false
                // and the list is unchanged.
                if (value)
                {
                    VerifyUnique();
                }

                _data.IsUnique = value;
            }
        }

        /// <summary>
        /// Gets or sets the element at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index of the element to get or set.</param>
        /// <value>The element at the specified index.</value>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="index"/> is negative.</exception>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="index"/> is greater than or equal to Count.</exception>
        /// <exception cref="InvalidOperationException">Replacing the element would create duplicates and IsUnique is true.</exception>
        public virtual IAECModelNode this[int index]
        {
            get
            {
                if (index < 0)
                {
                    throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
                }

                if (index >= _data.Count)
                {
                    throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
                }

                return _data.Items[index];
            }
            set
            {
                if (index < 0)
                {
                    throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
                }

                if (index >= _data.Count)
                {
                    throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
                }

                // The value may be written back into the slot it already holds; only a copy at
                // some other index counts as a duplicate.
                if (_data.IsUnique)
                {
                    VerifyUnique(value, index);
                }

                _data.Items[index] = value;
            }
        }

        object System.Collections.IList.this[int index]
        {
            get { return this[index]; }
            set { this[index] = (IAECModelNode)value; }
        }

        /// <summary>
        /// Returns the shared Data object, so a lock on a list and a lock on its read-only views
        /// are the same lock.
        /// </summary>
        public object SyncRoot
        {
            get { return _data; }
        }

        /// <summary>
        /// Adds an <see cref="IAECModelNode"/> to the end of the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <param name="value">The IAECModelNode to be added to the end of the <see cref="AECModelNodeList"/>.</param>
        /// <returns>The <see cref="AECModelNodeList"/> index at which the value has been added.</returns>
        /// <exception cref="InvalidOperationException">IsUnique is true and <paramref name="value"/> is already contained in the list.</exception>
        public virtual int Add(IAECModelNode value)
        {
            // Checked before anything changes, so a rejected value leaves the list untouched.
            if (_data.IsUnique)
            {
                VerifyUnique(value);
            }

            int count = _data.Count;
            // Growth happens only when every slot is full; see EnsureCapacity for the new size.
            if (count == _data.Items.Length)
            {
                _data.EnsureCapacity(count + 1);
            }

            _data.Items[count] = value;
            // Post-increment returns the old Count, which is the index just written. Adding to a
            // list of 3 returns 3 and leaves Count at 4.
            return _data.Count++;
        }

        int System.Collections.IList.Add(object value)
        {
            return Add((IAECModelNode)value);
        }

        /// <summary>
        /// Adds the elements of an AECModelNodeList to the end of the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <param name="collection">The collection whose elements should be added to the end of the <see cref="AECModelNodeList"/>.</param>
        /// <exception cref="BaseArgumentNullException"><paramref name="collection"/> is null.</exception>
        /// <exception cref="InvalidOperationException">IsUnique is true and <paramref name="collection"/> contains elements already contained in the list.</exception>
        public virtual void AddRange(AECModelNodeList collection)
        {
            if (collection == null)
            {
                throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");
            }

            AddRange(collection._data.Items, collection.Count);
        }

        /// <summary>
        /// Adds the elements of an array to the end of the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <param name="array">The array whose elements should be added to the end of the <see cref="AECModelNodeList"/>.</param>
        /// <exception cref="BaseArgumentNullException"><paramref name="array"/> is null.</exception>
        /// <exception cref="InvalidOperationException">IsUnique is true and <paramref name="array"/> contains elements already contained in the list.</exception>
        public virtual void AddRange(IAECModelNode[] array)
        {
            if (array == null)
            {
                throw new Torvolio.PrilaZo.BaseArgumentNullException("array");
            }

            AddRange(array, array.Length);
        }

        /// <summary>
        /// Searches the entire sorted <see cref="AECModelNodeList"/> for an <see cref="IAECModelNode"/> using the specified comparer and returns the zero-based index of the element.
        /// </summary>
        /// <param name="value">The IAECModelNode to locate. The value can be null.</param>
        /// <param name="comparer">The System.Collections.IComparer implementation to use when comparing elements.-or- null to use the IComparable implementation of each element.</param>
        /// <returns>The zero-based index of value in the <see cref="AECModelNodeList"/>, if item is found; otherwise, a negative number that is the bitwise complement of the index of the next element that is larger than item or, if there is no larger element, the bitwise complement of Count.</returns>
        public int BinarySearch(IAECModelNode value, System.Collections.IComparer comparer)
        {
            // Only the first Count slots are searched, so unused capacity, which holds nulls,
            // never takes part. The list must already be sorted by the same comparer, or the
            // result has no meaning.
            return Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
        }

        /// <summary>
        /// Searches a range of elements in the sorted <see cref="AECModelNodeList"/> for an element using the specified comparer and returns the zero-based index of the element.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range to search.</param>
        /// <param name="count">The length of the range to search.</param>
        /// <param name="value">The IAECModelNode to locate. The value can be null.</param>
        /// <param name="comparer">The System.Collections.IComparer implementation to use when comparing elements.-or- null to use the IComparable implementation of each element.</param>
        /// <returns>The zero-based index of value in the <see cref="AECModelNodeList"/>, if item is found; otherwise, a negative number that is the bitwise complement of the index of the next element that is larger than item or, if there is no larger element, the bitwise complement of Count.</returns>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="index"/> is negative.</exception>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="count"/> is negative.</exception>
        /// <exception cref="ArgumentException">index and count do not denote a valid range of elements in the <see cref="AECModelNodeList"/>.</exception>
        public int BinarySearch(int index, int count, IAECModelNode value, System.Collections.IComparer comparer)
        {
            if (index < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            }

            if (count < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            }

            // A range may end exactly at Count. Count 10 accepts index 7 with count 3, but rejects
            // index 8 with count 3.
            if (index + count > _data.Count)
            {
                throw new ArgumentException("Arguments denote invalid range of elements.");
            }

            return Array.BinarySearch(_data.Items, index, count, value, comparer);
        }

        /// <summary>
        /// Removes all elements from the <see cref="AECModelNodeList"/>.
        /// </summary>
        public virtual void Clear()
        {
            // Nothing to clear, so the array is not touched.
            if (_data.Count == 0)
            {
                return;
            }

            // Emptied slots are set to null so the list no longer keeps the removed nodes alive.
            // The capacity stays the same.
            Array.Clear(_data.Items, 0, _data.Count);
            _data.Count = 0;
        }

        /// <summary>
        /// Creates a shallow copy of the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <returns>A shallow copy of the <see cref="AECModelNodeList"/>.</returns>
        public virtual object Clone()
        {
            // Sized to Count, so the copy has no spare capacity. Elements are shared, not cloned.
            AECModelNodeList list = new AECModelNodeList(_data.Count);
            Array.Copy(_data.Items, 0, list._data.Items, 0, _data.Count);
            list._data.Count = _data.Count;
            // The uniqueness setting is carried over, unlike the copy constructor.
            list._data.IsUnique = _data.IsUnique;
            return list;
        }

        /// <summary>
        /// Determines whether an <see cref="IAECModelNode"/> is in the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <param name="value">The IAECModelNode to locate in the <see cref="AECModelNodeList"/>. The value can be null.</param>
        /// <returns>true if item is found in the <see cref="AECModelNodeList"/>; otherwise, false.</returns>
        public bool Contains(IAECModelNode value)
        {
            return (IndexOf(value) >= 0);
        }

        bool System.Collections.IList.Contains(object value)
        {
            return Contains((IAECModelNode)value);
        }

        /// <summary>
        /// Copies the entire <see cref="AECModelNodeList"/> to a compatible one-dimensional array.
        /// </summary>
        /// <param name="array">The one-dimensional array that is the destination of the elements copied from the <see cref="AECModelNodeList"/>. The array must have zero-based indexing.</param>
        public void CopyTo(IAECModelNode[] array)
        {
            ((System.Collections.ICollection)this).CopyTo(array, 0);
        }

        /// <summary>
        /// Copies a range of elements from the <see cref="AECModelNodeList"/> to a compatible one-dimensional array, starting at the specified index of the target array.
        /// </summary>
        /// <param name="array">The one-dimensional array that is the destination of the elements copied from the <see cref="AECModelNodeList"/>. The array must have zero-based indexing.</param>
        /// <param name="arrayIndex">The zero-based index in array at which copying begins.</param>
        public void CopyTo(IAECModelNode[] array, int arrayIndex)
        {
            ((System.Collections.ICollection)this).CopyTo(array, arrayIndex);
        }

        void System.Collections.ICollection.CopyTo(Array array, int arrayIndex)
        {
            // Checked first, so a bad target throws before any element is written.
            _data.CheckTargetArray(array, arrayIndex);
            Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
        }

        /// <summary>
        /// Returns an enumerator that iterates through the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <returns>An IAECModelNodeEnumerator for the entire <see cref="AECModelNodeList"/>.</returns>
        public IAECModelNodeEnumerator GetEnumerator()
        {
            // The enumerator reads the shared Data on each call, so it sees later changes to the
            // elements.
            return new Enumerator(_data);
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return (System.Collections.IEnumerator)GetEnumerator();
        }

        /// <summary>
        /// Searches for the specified <see cref="IAECModelNode"/> and returns the zero-based index of the first occurrence within the entire <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <param name="value">The IAECModelNode to locate in the <see cref="AECModelNodeList"/>. The value can be null.</param>
        /// <returns>The zero-based index of the first occurrence of item within the entire <see cref="AECModelNodeList"/>, if found; otherwise, -1.</returns>
        public int IndexOf(IAECModelNode value)
        {
            int count = _data.Count;
            IAECModelNode[] items = _data.Items;
            // Null is handled in its own loop so that null entries can be found too.
            if (value == null)
            {
                for (int i = 0; i < count; i++)
                {
                    if (items[i] == null)
                    {
                        return i;
                    }
                }
                return -1;
            }

            for (int i = 0; i < count; i++)
            {
                // The == operator on an interface type compares references. Two distinct node
                // objects that hold equal data count as different, both here and in every
                // uniqueness check.
                if (value == items[i])
                {
                    return i;
                }
            }

            return -1;
        }

        int System.Collections.IList.IndexOf(object value)
        {
            return IndexOf((IAECModelNode)value);
        }

        /// <summary>
        /// Inserts an element into the <see cref="AECModelNodeList"/> at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which value should be inserted.</param>
        /// <param name="value">The IAECModelNode to insert.</param>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="index"/> is negative.</exception>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="index"/> is greater than Count.</exception>
        /// <exception cref="InvalidOperationException">IsUnique is true and <paramref name="value"/> is already contained in the <see cref="AECModelNodeList"/>.</exception>
        public virtual void Insert(int index, IAECModelNode value)
        {
            int count = _data.Count;
            if (index < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            }

            // Index equal to Count is allowed and appends to the end.
            if (index > count)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");
            }

            if (_data.IsUnique)
            {
                VerifyUnique(value);
            }

            // The capacity is grown before the shift so there is a free slot at the end for the
            // moved elements.
            if (count == _data.Items.Length)
            {
                _data.EnsureCapacity(count + 1);
            }

            if (index < count)
            {
                // Moves the tail up by one slot. With Count 5 and index 2, elements 2..4 move to
                // 3..5, which frees slot 2.
                Array.Copy(_data.Items, index, _data.Items, index + 1, count - index);
            }

            _data.Items[index] = value;
            _data.Count++;
        }

        void System.Collections.IList.Insert(int index, object value)
        {
            Insert(index, (IAECModelNode)value);
        }

        /// <summary>
        /// Returns a read-only wrapper around an <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <param name="collection">The <see cref="AECModelNodeList"/> to wrap.</param>
        /// <returns>A read-only wrapper around collection.</returns>
        /// <exception cref="BaseArgumentNullException"><paramref name="collection"/> is null.</exception>
        public static AECModelNodeList ReadOnly(AECModelNodeList collection)
        {
            if (collection == null)
            {
                throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");
            }

            // The wrapper shares the same Data as the list, not a copy. Later changes to the list
            // show through the wrapper, and the wrapper itself refuses all changes.
            return new ReadOnlyAECModelNodeList(collection._data);
        }

        /// <summary>
        /// Removes the first occurrence of an IAECModelNode from the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <param name="value">The IAECModelNode to remove from the <see cref="AECModelNodeList"/>. The value can be null.</param>
        public void Remove(IAECModelNode value)
        {
            // Only the first match is removed; in a list that is not unique, later copies remain.
            int index = IndexOf(value);
            if (index >= 0)
            {
                RemoveAt(index);
            }
        }

        void System.Collections.IList.Remove(object value)
        {
            Remove((IAECModelNode)value);
        }

        /// <summary>
        /// Removes the element at the specified index of the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <param name="index">The zero-based index of the element to remove.</param>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="index"/> is negative.</exception>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="index"/> is greater than or equal to Count.</exception>
        public virtual void RemoveAt(int index)
        {
            if (index < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            }

            if (index >= _data.Count)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
            }

            var data = _data;
            int count;
            IAECModelNode[] items;
            // Count is decremented first, so count now indexes the last live slot that has to be
            // emptied.
            count = --data.Count;
            items = _data.Items;
            // Closes the gap. With Count 5 and index 1, the new count is 4 and elements 2..4 move
            // to 1..3.
            if (index < count)
            {
                Array.Copy(items, index + 1, items, index, count - index);
            }

            // Clears the old last slot, now a duplicate, so it no longer holds a reference to the
            // node.
            items[count] = null;
        }

        /// <summary>
        /// Removes a range of elements from the <see cref="AECModelNodeList"/>.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range of elements to remove.</param>
        /// <param name="count">The number of elements to remove.</param>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="index"/> is negative.</exception>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="count"/> is negative.</exception>
        /// <exception cref="ArgumentException">index and count do not denote a valid range of elements in the <see cref="AECModelNodeList"/>.</exception>
        public virtual void RemoveRange(int index, int count)
        {
            if (index < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            }

            if (count < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            }

            if (index + count > _data.Count)
            {
                throw new ArgumentException("Arguments denote invalid range of elements.");
            }

            // Returns before changing Count, so an empty range moves and clears nothing.
            if (count == 0)
            {
                return;
            }

            // Worked example: Count 10, index 2, count 3. The new Count is 7, elements 5..9 move
            // to 2..6, and slots 7..9 are cleared.
            _data.Count -= count;
            if (index < _data.Count)
            {
                Array.Copy(_data.Items, index + count, _data.Items, index, _data.Count - index);
            }

            Array.Clear(_data.Items, _data.Count, count);
        }

        /// <summary>
        /// Reverses the order of the elements in the <see cref="AECModelNodeList"/>.
        /// </summary>
        public virtual void Reverse()
        {
            if (_data.Count > 1)
            {
                Array.Reverse(_data.Items, 0, _data.Count);
            }
        }

        /// <summary>
        /// Reverses the order of the elements in the specified range.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range to reverse.</param>
        /// <param name="count">The number of elements in the range to reverse.</param>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="index"/> is negative.</exception>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="count"/> is negative.</exception>
        /// <exception cref="ArgumentException">index and count do not denote a valid range of elements in the <see cref="AECModelNodeList"/>.</exception>
        public virtual void Reverse(int index, int count)
        {
            if (index < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            }

            if (count < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            }

            if (index + count > _data.Count)
            {
                throw new ArgumentException("Arguments denote invalid range of elements.");
            }

            // Ranges of zero or one element are already in their reversed order, so the call is
            // skipped.
            if ((count > 1) && (_data.Count > 1))
            {
                Array.Reverse(_data.Items, index, count);
            }
        }

        /// <summary>
        /// Sorts the elements in the entire <see cref="AECModelNodeList"/>.
        /// </summary>
        public virtual void Sort()
        {
            if (_data.Count > 1)
            {
                // With no comparer, each element must implement IComparable; otherwise Array.Sort
                // throws. Only the first Count slots are sorted, so the null slots in spare
                // capacity stay at the end.
                Array.Sort(_data.Items, 0, _data.Count);
            }
        }

        /// <summary>
        /// Sorts the elements in the entire <see cref="AECModelNodeList"/> using the specified comparer.
        /// </summary>
        /// <param name="comparer">The System.Collections.IComparer implementation to use when comparing elements.-or- null to use the IComparable implementation of each element.</param>
        public virtual void Sort(System.Collections.IComparer comparer)
        {
            if (_data.Count > 1)
            {
                Array.Sort(_data.Items, 0, _data.Count, comparer);
            }
        }

        /// <summary>
        /// Sorts the elements in a range of elements in <see cref="AECModelNodeList"/> using the specified comparer.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range to sort.</param>
        /// <param name="count">The length of the range to sort.</param>
        /// <param name="comparer">The System.Collections.IComparer implementation to use when comparing elements.-or- null to use the IComparable implementation of each element.</param>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="index"/> is negative.</exception>
        /// <exception cref="BaseArgumentOutOfRangeException"><paramref name="count"/> is negative.</exception>
        /// <exception cref="ArgumentException">index and count do not denote a valid range of elements in the <see cref="AECModelNodeList"/>.</exception>
        public virtual void Sort(int index, int count, System.Collections.IComparer comparer)
        {
            if (index < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            }

            if (count < 0)
            {
                throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            }

            if (index + count > _data.Count)
            {
                throw new ArgumentException("Arguments denote invalid range of elements.");
            }

            // Ranges of zero or one element are already sorted, so the call is skipped.
            if ((count > 1) && (_data.Count > 1))
            {
                Array.Sort(_data.Items, index, count, comparer);
            }
        }

        /// <summary>
        /// Copies the elements of the <see cref="AECModelNodeList"/> to a new array.
        /// </summary>
        /// <returns>An array containing copies of the elements of the <see cref="AECModelNodeList"/>.</returns>
        public IAECModelNode[] ToArray()
        {
            // Sized to Count, so the result never includes spare capacity.
            var items = new IAECModelNode[_data.Count];
            Array.Copy(_data.Items, items, _data.Count);
            return items;
        }

        /// <summary>
        /// Sets the capacity to the actual number of elements in the <see cref="AECModelNodeList"/>.
        /// </summary>
        public virtual void TrimToSize()
        {
            // With Count 0 this leaves a 16-slot array, because SetCapacity maps zero to
            // DefaultCapacity.
            _data.SetCapacity(_data.Count);
        }

        /// <summary>
        /// Takes an explicit count so that a list's backing array, which may be longer than its
        /// Count, can be passed in directly.
        /// </summary>
        private void AddRange(IAECModelNode[] items, int count)
        {
            if (count == 0)
            {
                return;
            }

            // Each of the count items is checked against the list and against the items before it
            // in the range.
            if (_data.IsUnique)
            {
                for (int i = 0; i < count; i++)
                {
                    VerifyUnique(items[i]);
                    for (int j = 0; j < i; j++)
                    {
                        if (items[j] == items[i])
                        {
                            throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
                        }
                    }
                }
            }

            // Grows at most once for the whole range, not once per element.
            if (_data.Count + count > _data.Items.Length)
            {
                _data.EnsureCapacity(_data.Count + count);
            }

            // Appends after the current last element. With Count 4 and count 3, slots 4..6 are
            // filled and Count becomes 7.
            Array.Copy(items, 0, _data.Items, _data.Count, count);
            _data.Count += count;
        }

        /// <summary>
        /// Checks the list as it is now, before uniqueness is switched on.
        /// </summary>
        private void VerifyUnique()
        {
            IAECModelNode[] items = _data.Items;
            // Goes from the end toward index 1. IndexOf returns the first match, so a result below
            // i means an earlier copy of items[i] exists. For example, with items A, B, A,
            // checking i = 2 finds index 0 and throws. Index 0 needs no check of its own.
            for (int i = _data.Count - 1; i > 0; i--)
            {
                if (IndexOf(items[i]) < i)
                {
                    throw new InvalidOperationException("Collection cannot contain duplicate elements.");
                }
            }
        }

        /// <summary>
        /// Used before adding a new element: any match at all is a duplicate.
        /// </summary>
        private void VerifyUnique(IAECModelNode value)
        {
            if (IndexOf(value) >= 0)
            {
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
            }
        }

        /// <summary>
        /// Used when replacing an element: a match only at the slot being replaced is allowed.
        /// </summary>
        private void VerifyUnique(IAECModelNode value, int index)
        {
            int pos = IndexOf(value);
            if (pos >= 0 && pos != index)
            {
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
            }
        }

        /// <summary>
        /// Contains the state of a AECModelNodeList.
        /// </summary>
        [Serializable]
        private sealed class Data
        {
            /// <summary>
            /// The default capacity.
            /// </summary>
            public const int DefaultCapacity = 16;

            /// <summary>
            /// An array containing the list's elements.
            /// </summary>
            public IAECModelNode[] Items;

            /// <summary>
            /// The number of elements in the list.
            /// </summary>
            public int Count;

            /// <summary>
            /// Indicates whether the list contains unique items.
            /// </summary>
            public bool IsUnique;

            /// <summary>
            /// Shared checks for the CopyTo overloads.
            /// </summary>
            public void CheckTargetArray(Array array, int arrayIndex)
            {
                if (array == null)
                {
                    throw new Torvolio.PrilaZo.BaseArgumentNullException("array");
                }

                if (array.Rank > 1)
                {
                    throw new ArgumentException("Argument cannot be multidimensional.", "array");
                }

                // Copying an empty list to index 0 is accepted even for a zero-length array, which
                // the length checks below would otherwise reject.
                if ((arrayIndex == 0) && (Count == 0))
                {
                    return;
                }

                if (arrayIndex < 0)
                {
                    throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("arrayIndex", arrayIndex, "Argument cannot be negative.");
                }

                if (arrayIndex >= array.Length)
                {
                    throw new ArgumentException("Argument must be less than array length.", "arrayIndex");
                }

                // Free room counted from arrayIndex. Count 5 into a 10-slot array fits at index 5
                // but not at index 6.
                if (Count > array.Length - arrayIndex)
                {
                    throw new ArgumentException("Argument section must be large enough for collection.", "array");
                }
            }

            /// <summary>
            /// Grows to at least minimum, doubling when that is enough. A length of 16 with minimum
            /// 17 gives 32. A length of 0 gives 16. A length of 4 with minimum 14 gives 14, because
            /// doubling to 8 is too small.
            /// </summary>
            public void EnsureCapacity(int minimum)
            {
                int capacity = (Items.Length == 0) ? DefaultCapacity : (Items.Length * 2);
                if (capacity < minimum)
                {
                    capacity = minimum;
                }

                SetCapacity(capacity);
            }

            public void SetCapacity(int capacity)
            {
                // The same size needs no new array.
                if (capacity == Items.Length)
                {
                    return;
                }

                if (capacity == 0)
                {
                    Items = new IAECModelNode[DefaultCapacity];
                    return;
                }

                // Only the first Count live elements are copied; the rest of the new array starts
                // as null.
                IAECModelNode[] items = new IAECModelNode[capacity];
                Array.Copy(Items, items, Count);
                Items = items;
            }
        }

        /// <summary>
        /// Enumerates the elements of a AECModelNodeList.
        /// </summary>
        [Serializable]
        private sealed class Enumerator : IAECModelNodeEnumerator, System.Collections.IEnumerator
        {
            private readonly Data _data;
            private int _hash;
            private int _index;

            internal Enumerator(Data data)
            {
                _data = data;
                // Keeps the Count at creation. MoveNext throws once Count has changed, for example
                // after an Add or Remove.
                _hash = data.Count;
                // Starts before the first element, so Current throws until MoveNext has been
                // called.
                _index = -1;
            }

            public IAECModelNode Current
            {
                get
                {
                    // Checked against the current Count, so Current throws both before the first
                    // MoveNext and after the end.
                    if ((_index < 0) || (_index >= _data.Count))
                    {
                        throw new InvalidOperationException("Enumerator is not on a collection element.");
                    }

                    return _data.Items[_index];
                }
            }

            object System.Collections.IEnumerator.Current
            {
                get { return Current; }
            }

            public bool MoveNext()
            {
                if (_hash != _data.Count)
                {
                    throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
                }

                // Stops at the Count seen at creation or at the last Reset.
                return (++_index < _hash);
            }

            public void Reset()
            {
                // Takes a new snapshot of Count, so an enumerator that was invalidated by a change
                // can be used again after Reset.
                _hash = _data.Count;
                _index = -1;
            }
        }

        /// <summary>
        /// Provides a read-only AECModelNodeList.
        /// </summary>
        private sealed class ReadOnlyAECModelNodeList : AECModelNodeList
        {
            public ReadOnlyAECModelNodeList(Data data)
                : base(data)
            {
            }

            /// <summary>
            /// Every member that changes the list is overridden to throw NotSupportedException.
            /// Members that only read it fall through to the base class and use the shared Data.
            /// </summary>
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

            public override IAECModelNode this[int index]
            {
                get { return base[index]; }
                set { throw new NotSupportedException("Read-only collections cannot be modified."); }
            }

            public override int Add(IAECModelNode value)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void AddRange(AECModelNodeList collection)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void AddRange(IAECModelNode[] array)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void Clear()
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override object Clone()
            {
                // The base Clone makes a separate copy of the elements, so the new read-only list
                // does not share Data with this one or with the list it wraps.
                return new ReadOnlyAECModelNodeList(((AECModelNodeList)base.Clone())._data);
            }

            public override void Insert(int index, IAECModelNode value)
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

            public override void Sort(System.Collections.IComparer comparer)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void Sort(int index, int count, System.Collections.IComparer comparer)
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }

            public override void TrimToSize()
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }
        }
    }
}
