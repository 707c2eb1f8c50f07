/*
 * A growable, array-backed list of AECMaterialCategory values that implements the non-generic
 * IList contract alongside typed overloads, with an optional mode that rejects duplicate
 * references. All state lives in one nested Data object holding the backing array, the live
 * element count and the uniqueness flag. The list, its enumerators and any read-only view made by
 * ReadOnly share that object, so a change made through the list is seen by all of them. Mutators
 * check their arguments, run the uniqueness check when the flag is on, grow the array through
 * Data.EnsureCapacity, then shift or copy elements and adjust Count.
 */
using Torvolio.CaltaRa.Materials;
using Torvolio.PrilaZo;
using NineRays.Obfuscator;
using System;
using System.Collections;
namespace Torvolio.CaltaRa.Collections
{
/// <summary>
/// The element type's own equality is never used: lookups, Contains, Remove and the uniqueness rule
/// all compare by reference, so two distinct but equal-looking categories are treated as different
/// elements.
/// </summary>
[Serializable]
public class AECMaterialCategoryList : IAECMaterialCategoryList, IAECMaterialCategoryCollection, IList, ICollection, IEnumerable, ICloneable
{
    [NotObfuscate]
    private readonly Data _data;
    /// <summary>
    /// Wraps an existing Data without copying it; ReadOnly relies on this so the read-only view
    /// stays live over the source list's storage.
    /// </summary>
    private AECMaterialCategoryList(Data b)
    {
        _data = b;
    }

    public AECMaterialCategoryList()
    {
        _data = new Data();
        // Starts with room for 16 elements, the same figure as Data.DefaultCapacity.
        _data.Items = new AECMaterialCategory[16];
    }

    public AECMaterialCategoryList(int capacity)
    {
        if (capacity < 0)
        {
            throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
        }
        _data = new Data();
        // A capacity of 0 is accepted; the first Add then grows the array to Data.DefaultCapacity
        // because EnsureCapacity treats an empty array specially.
        _data.Items = new AECMaterialCategory[capacity];
    }

    public AECMaterialCategoryList(AECMaterialCategoryList collection)
    {
        if (collection == null)
        {
            throw new BaseArgumentNullException("collection");
        }
        _data = new Data();
        // The new list's IsUnique is false, so AddRange copies without duplicate checks even if
        // the source list was unique; only the first Count slots of the source array are taken.
        _data.Items = new AECMaterialCategory[collection.Count];
        AddRange(collection._data.Items, collection.Count);
    }

    public AECMaterialCategoryList(AECMaterialCategory[] array)
    {
        if (array == null)
        {
            throw new BaseArgumentNullException("array");
        }
        _data = new Data();
        // The array is sized exactly to the input, so no growth happens during the AddRange that
        // follows.
        _data.Items = new AECMaterialCategory[array.Length];
        AddRange(array, array.Length);
    }

    /// <summary>
    /// Capacity is the length of the backing array, not the number of elements; slots from Count up
    /// to Capacity are kept null.
    /// </summary>
    public virtual int Capacity
    {
        get
        {
            return _data.Items.Length;
        }
        set
        {
            if (value < _data.Count)
            {
                throw new BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");
            }
            // Setting 0 on an empty list does not give a zero-length array: SetCapacity replaces
            // it with an array of DefaultCapacity.
            _data.SetCapacity(value);
        }
    }

    public int Count
    {
        get
        {
            return _data.Count;
        }
    }

    public virtual bool IsFixedSize
    {
        get
        {
            return false;
        }
    }

    public virtual bool IsReadOnly
    {
        get
        {
            return false;
        }
    }

    public bool IsSynchronized
    {
        get
        {
            return false;
        }
    }

    /// <summary>
    /// Turning the flag on first scans the current contents and throws InvalidOperationException on
    /// a duplicate, leaving the flag off; turning it off does no checking.
    /// </summary>
    public virtual bool IsUnique
    {
        get
        {
            return _data.IsUnique;
        }
        set
        {
            if (value == _data.IsUnique)
            {
                return;
            }
            if (value)
            {
                EnforceUnique();
            }
            _data.IsUnique = value;
        }
    }

    public virtual AECMaterialCategory this[int index]
    {
        get
        {
            if (index < 0)
            {
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            }
            if (index >= _data.Count)
            {
                throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
            }
            return _data.Items[index];
        }
        set
        {
            if (index < 0)
            {
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            }
            if (index >= _data.Count)
            {
                throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
            }
            // The slot being replaced is excluded, so writing the same reference back to its own
            // index is allowed on a unique list.
            if (_data.IsUnique)
            {
                EnforceUnique(value, index);
            }
            _data.Items[index] = value;
        }
    }

    /// <summary>
    /// The casts here and in the other IList members throw InvalidCastException for objects of
    /// another type; null passes through.
    /// </summary>
    object IList.this[int index]
    {
        get
        {
            return this[index];
        }
        set
        {
            this[index] = (AECMaterialCategory)value;
        }
    }

    public object SyncRoot
    {
        get
        {
            // The shared Data object serves as the lock target, so a read-only view and its source
            // list lock on the same object.
            return _data;
        }
    }

    public virtual int Add(AECMaterialCategory value)
    {
        if (_data.IsUnique)
        {
            EnforceUnique(value);
        }
        // Count doubles as the index of the next free slot; the array grows only when that slot is
        // past its end.
        int num = _data.Count;
        if (num == _data.Items.Length)
        {
            _data.EnsureCapacity(num + 1);
        }
        _data.Items[num] = value;
        // Post-increment returns the index the value was stored at, e.g. 3 when the list held 3
        // elements, and leaves Count at 4.
        return _data.Count++;
    }

    int IList.Add(object value)
    {
        return Add((AECMaterialCategory)value);
    }

    public virtual void AddRange(AECMaterialCategoryList collection)
    {
        if (collection == null)
        {
            throw new BaseArgumentNullException("collection");
        }
        // Only the live part of the other list's array is passed, never its trailing null slots.
        AddRange(collection._data.Items, collection.Count);
    }
    
    public virtual void AddRange(AECMaterialCategory[] array)
    {
        if (array == null)
        {
            throw new BaseArgumentNullException("array");
        }
        AddRange(array, array.Length);
    }
    
    /// <summary>
    /// Correct only if the live elements are already sorted by the same comparer; follows
    /// Array.BinarySearch, so a miss returns the bitwise complement of the insertion point.
    /// </summary>
    public int BinarySearch(AECMaterialCategory value, IComparer comparer)
    {
        return Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
    }

    public int BinarySearch(int index, int count, AECMaterialCategory value, IComparer comparer)
    {
        if (index < 0)
        {
            throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
        }
        if (count < 0)
        {
            throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
        }
        // Example: with Count 5, index 3 and count 2 pass, while index 4 and count 2 reach slot 5
        // and are rejected.
        if (index + count > _data.Count)
        {
            throw new ArgumentException("Arguments denote invalid range of elements.");
        }
        return Array.BinarySearch(_data.Items, index, count, value, comparer);
    }

    public virtual void Clear()
    {
        if (_data.Count == 0)
        {
            return;
        }
        // Clearing the used slots drops the list's references so the array keeps the
        // null-after-Count rule.
        Array.Clear(_data.Items, 0, _data.Count);
        _data.Count = 0;
    }

    /// <summary>
    /// A shallow copy: both lists hold the same category references, but each has its own array and
    /// Data, and the uniqueness flag is carried over.
    /// </summary>
    public virtual object Clone()
    {
        AECMaterialCategoryList aECMaterialCategoryList = new AECMaterialCategoryList(_data.Count);
        Array.Copy(_data.Items, 0, aECMaterialCategoryList._data.Items, 0, _data.Count);
        aECMaterialCategoryList._data.Count = _data.Count;
        aECMaterialCategoryList._data.IsUnique = _data.IsUnique;
        return aECMaterialCategoryList;
    }

    public bool Contains(AECMaterialCategory value)
    {
        return IndexOf(value) >= 0;
    }

    bool IList.Contains(object value)
    {
        return Contains((AECMaterialCategory)value);
    }
    
    /// <summary>
    /// A deep copy: each non-null element is replaced by its own Clone result and null slots stay
    /// null; the new list's IsUnique stays false whatever the source's setting.
    /// </summary>
    public AECMaterialCategoryList Copy()
    {
        int count = _data.Count;
        AECMaterialCategoryList aECMaterialCategoryList = new AECMaterialCategoryList(count);
        AECMaterialCategory[] items = _data.Items;
        AECMaterialCategory[] items2 = aECMaterialCategoryList._data.Items;
        for (int i = 0; i < count; i++)
        {
            if (items[i] != null)
            {
                items2[i] = (AECMaterialCategory)items[i].Clone();
            }
        }
        aECMaterialCategoryList._data.Count = count;
        return aECMaterialCategoryList;
    }
    
    public void CopyTo(AECMaterialCategory[] array)
    {
        ((ICollection)this).CopyTo(array, 0);
    }

    public void CopyTo(AECMaterialCategory[] array, int arrayIndex)
    {
        ((ICollection)this).CopyTo(array, arrayIndex);
    }

    /// <summary>
    /// Both typed CopyTo overloads end here, so the checks in Data.CheckTargetArray apply to every
    /// copy.
    /// </summary>
    void ICollection.CopyTo(Array array, int arrayIndex)
    {
        _data.CheckTargetArray(array, arrayIndex);
        Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
    }

    /// <summary>
    /// The enumerator reads the shared Data directly instead of a snapshot, so it sees element
    /// changes made while it runs.
    /// </summary>
    public IAECMaterialCategoryEnumerator GetEnumerator()
    {
        return new Enumerator(_data);
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
        return (IEnumerator)GetEnumerator();
    }

    public int IndexOf(AECMaterialCategory value)
    {
        int num = _data.Count;
        AECMaterialCategory[] items = _data.Items;
        // A null argument is matched against null slots; otherwise only the same object instance
        // matches, and the first match from the front wins.
        if (value == null)
        {
            for (int i = 0; i < num; i++)
            {
                if (items[i] == null)
                {
                    return i;
                }
            }
            return -1;
        }
        for (int j = 0; j < num; j++)
        {
            if (ReferenceEquals(value, items[j]))
            {
                return j;
            }
        }
        return -1;
    }

    int IList.IndexOf(object value)
    {
        return IndexOf((AECMaterialCategory)value);
    }

    public virtual void Insert(int index, AECMaterialCategory value)
    {
        int count = _data.Count;
        if (index < 0)
        {
            throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
        }
        // index may equal Count, which appends at the end with no shifting.
        if (index > count)
        {
            throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");
        }
        if (_data.IsUnique)
        {
            EnforceUnique(value);
        }
        // Growth happens before the shift so the shifted tail has room in the array.
        if (count == _data.Items.Length)
        {
            _data.EnsureCapacity(count + 1);
        }
        if (index < count)
        {
            // Example: inserting at 1 into [A,B,C] copies B,C one slot right to give [A,B,B,C],
            // then slot 1 is overwritten to give [A,X,B,C].
            Array.Copy(_data.Items, index, _data.Items, index + 1, count - index);
        }
        _data.Items[index] = value;
        _data.Count++;
    }

    void IList.Insert(int index, object value)
    {
        Insert(index, (AECMaterialCategory)value);
    }

    /// <summary>
    /// The view shares the source's Data: later changes to the source show through the view, while
    /// writes through the view throw.
    /// </summary>
    public static AECMaterialCategoryList ReadOnly(AECMaterialCategoryList collection)
    {
        if (collection == null)
        {
            throw new BaseArgumentNullException("collection");
        }
        return new ReadOnlyAECMaterialCategoryList(collection._data);
    }

    /// <summary>
    /// Removes only the first matching reference, and does nothing when there is none; on a
    /// read-only view a found value reaches the overridden RemoveAt and throws.
    /// </summary>
    public void Remove(AECMaterialCategory value)
    {
        int index = IndexOf(value);
        if (index >= 0)
        {
            RemoveAt(index);
        }
    }

    void IList.Remove(object value)
    {
        Remove((AECMaterialCategory)value);
    }

    public virtual void RemoveAt(int index)
    {
        if (index < 0)
        {
            throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
        }
        if (index >= _data.Count)
        {
            throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
        }
        Data data = _data;
        int num;
        AECMaterialCategory[] items;
        // Count is lowered first, so num is both the new Count and the index of the old last slot.
        int num2 = data.Count - 1;
        data.Count = num2;
        num = num2;
        items = _data.Items;
        if (index < num)
        {
            // Example: removing index 1 from [A,B,C,D] shifts C,D left to give [A,C,D,D], and the
            // next step nulls the stale last slot.
            Array.Copy(items, index + 1, items, index, num - index);
        }
        items[num] = null;
    }

    public virtual void RemoveRange(int index, int count)
    {
        if (index < 0)
        {
            throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
        }
        if (count < 0)
        {
            throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
        }
        if (index + count > _data.Count)
        {
            throw new ArgumentException("Arguments denote invalid range of elements.");
        }
        if (count == 0)
        {
            return;
        }
        // Example: Count 5, index 1, count 2 lowers Count to 3, copies slots 3 and 4 into 1 and 2,
        // then clears slots 3 and 4.
        _data.Count -= count;
        if (index < _data.Count)
        {
            Array.Copy(_data.Items, index + count, _data.Items, index, _data.Count - index);
        }
        Array.Clear(_data.Items, _data.Count, count);
    }

    public virtual void Reverse()
    {
        if (_data.Count > 1)
        {
            Array.Reverse(_data.Items, 0, _data.Count);
        }
    }

    public virtual void Reverse(int index, int count)
    {
        if (index < 0)
        {
            throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
        }
        if (count < 0)
        {
            throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
        }
        if (index + count > _data.Count)
        {
            throw new ArgumentException("Arguments denote invalid range of elements.");
        }
        // A range of 0 or 1 elements is already in its reversed order, so Array.Reverse is
        // skipped.
        if (count > 1 && _data.Count > 1)
        {
            Array.Reverse(_data.Items, index, count);
        }
    }

    public virtual void Sort()
    {
        if (_data.Count > 1)
        {
            // Without a comparer the order comes from the elements' own IComparable
            // implementation, as Array.Sort requires.
            Array.Sort(_data.Items, 0, _data.Count);
        }
    }

    public virtual void Sort(IComparer comparer)
    {
        if (_data.Count > 1)
        {
            Array.Sort(_data.Items, 0, _data.Count, comparer);
        }
    }

    public virtual void Sort(int index, int count, IComparer comparer)
    {
        if (index < 0)
        {
            throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
        }
        if (count < 0)
        {
            throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
        }
        if (index + count > _data.Count)
        {
            throw new ArgumentException("Arguments denote invalid range of elements.");
        }
        if (count > 1 && _data.Count > 1)
        {
            Array.Sort(_data.Items, index, count, comparer);
        }
    }

    /// <summary>
    /// The result is a new array of exactly Count elements, independent of the list's storage.
    /// </summary>
    public AECMaterialCategory[] ToArray()
    {
        AECMaterialCategory[] array = new AECMaterialCategory[_data.Count];
        Array.Copy(_data.Items, array, _data.Count);
        return array;
    }

    public virtual void TrimToSize()
    {
        // On an empty list this leaves an array of DefaultCapacity rather than zero length,
        // because of the special case in SetCapacity.
        _data.SetCapacity(_data.Count);
    }

    private void AddRange(AECMaterialCategory[] values, int count)
    {
        // An empty range returns before any uniqueness check or growth.
        if (count == 0)
        {
            return;
        }
        // On a unique list each of the count values is checked against the list and against the
        // values before it in the range.
        if (_data.IsUnique)
        {
            for (int i = 0; i < count; i++)
            {
                // This checks against elements already in the list; the inner loop then catches
                // duplicates inside the range itself, e.g. [X,Y,X] fails at i = 2 when j = 0.
                EnforceUnique(values[i]);
                for (int j = 0; j < i; j++)
                {
                    if (ReferenceEquals(values[j], values[i]))
                    {
                        throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
                    }
                }
            }
        }
        if (_data.Count + count > _data.Items.Length)
        {
            // Validation runs before the copy, so a duplicate found above leaves the list
            // unchanged.
            _data.EnsureCapacity(_data.Count + count);
        }
        Array.Copy(values, 0, _data.Items, _data.Count, count);
        _data.Count += count;
    }

    private void EnforceUnique()
    {
        AECMaterialCategory[] items = _data.Items;
        // Walking down to index 1, each element is looked up from the front; a first match before
        // its own position shows an earlier copy. Example: [A,B,A] fails at num = 2 since
        // IndexOf(A) is 0. Repeated nulls count as duplicates too.
        for (int num = _data.Count - 1; num > 0; num--)
        {
            if (IndexOf(items[num]) < num)
            {
                throw new InvalidOperationException("Collection cannot contain duplicate elements.");
            }
        }
    }

    private void EnforceUnique(AECMaterialCategory value)
    {
        // Used by Add, Insert and AddRange before storing; any existing match, including a null
        // already in the list when value is null, is rejected.
        if (IndexOf(value) >= 0)
        {
            throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
        }
    }

    private void EnforceUnique(AECMaterialCategory value, int exceptIndex)
    {
        int num = IndexOf(value);
        if (num >= 0 && num != exceptIndex)
        {
            throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
        }
    }

    /// <summary>
    /// The single state object behind a list: Items is the backing array whose length is the
    /// capacity, Count is the number of live elements at the front, and IsUnique is the duplicate
    /// rule flag.
    /// </summary>
    [Serializable]
    [NotObfuscate]
    private sealed class Data
    {
        [NotObfuscate]
        public const int DefaultCapacity = 16;

        [NotObfuscate]
        public AECMaterialCategory[] Items;

        [NotObfuscate]
        public int Count;

        [NotObfuscate]
        public bool IsUnique;

        public void CheckTargetArray(Array array, int arrayIndex)
        {
            if (array == null)
            {
                throw new BaseArgumentNullException("array");
            }
            if (array.Rank > 1)
            {
                throw new ArgumentException("Argument cannot be multidimensional.", "array");
            }
            // An empty list copied to position 0 needs no room, so even a zero-length target array
            // is accepted.
            if (arrayIndex == 0 && Count == 0)
            {
                return;
            }
            if (arrayIndex < 0)
            {
                throw new BaseArgumentOutOfRangeException("arrayIndex", arrayIndex, "Argument cannot be negative.");
            }
            if (arrayIndex >= array.Length)
            {
                throw new ArgumentException("Argument must be less than array length.", "arrayIndex");
            }
            // Example: Count 3 into a 5-element array at arrayIndex 2 fits exactly, while
            // arrayIndex 3 leaves only 2 slots and throws.
            if (Count > array.Length - arrayIndex)
            {
                throw new ArgumentException("Argument section must be large enough for collection.", "array");
            }
        }

        public void EnsureCapacity(int minimum)
        {
            // Growth doubles the current length, or starts at 16 from an empty array, and jumps
            // straight to minimum if doubling is not enough. Example: length 16 needing 40 becomes
            // 40, while needing 17 becomes 32.
            int num = ((Items.Length == 0) ? DefaultCapacity : (Items.Length * 2));
            if (num < minimum)
            {
                num = minimum;
            }
            SetCapacity(num);
        }

        public void SetCapacity(int capacity)
        {
            if (capacity == Items.Length)
            {
                return;
            }
            // A zero request is turned into a fresh array of DefaultCapacity; no elements are
            // copied, which matches the only callers that can reach it with Count at 0.
            if (capacity == 0)
            {
                Items = new AECMaterialCategory[DefaultCapacity];
                return;
            }
            AECMaterialCategory[] array = new AECMaterialCategory[capacity];
            // Only the first Count slots are copied; callers make sure capacity is at least Count.
            Array.Copy(Items, array, Count);
            Items = array;
        }
    }
    /// <summary>
    /// Walks the shared Data from index -1; it notices changes in Count, but not an element
    /// replaced through the indexer or a removal followed by an add.
    /// </summary>
    [Serializable]
    private sealed class Enumerator : IAECMaterialCategoryEnumerator, IEnumerator
    {
        private readonly Data _data;

        private int _size;

        private int _index;

        internal Enumerator(Data b)
        {
            _data = b;
            // The count seen at creation is what MoveNext compares against to detect adds and
            // removes.
            _size = b.Count;
            _index = -1;
        }

        public AECMaterialCategory Current
        {
            get
            {
                // Before the first MoveNext, and after MoveNext returns false, Current throws
                // instead of returning a stale slot.
                if (_index < 0 || _index >= _data.Count)
                {
                    throw new InvalidOperationException("Enumerator is not on a collection element.");
                }
                return _data.Items[_index];
            }
        }

        object IEnumerator.Current
        {
            get
            {
                return Current;
            }
        }

        public bool MoveNext()
        {
            if (_size != _data.Count)
            {
                throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
            }
            // The count check comes first, so after a change even a finished enumerator throws on
            // its next MoveNext.
            return ++_index < _size;
        }

        public void Reset()
        {
            // Reset takes the current count again, so an enumerator invalidated by a change
            // becomes usable after Reset.
            _size = _data.Count;
            _index = -1;
        }
    }
    /// <summary>
    /// Every mutating virtual member throws NotSupportedException; reads, searches, ToArray, CopyTo
    /// and Copy go to the shared Data. Copy returns an ordinary writable list.
    /// </summary>
    private sealed class ReadOnlyAECMaterialCategoryList : AECMaterialCategoryList
    {
        public ReadOnlyAECMaterialCategoryList(Data data)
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
                throw new NotSupportedException("Read-only collections cannot be modified.");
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
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }
        }

        public override AECMaterialCategory this[int index]
        {
            get
            {
                return base[index];
            }
            set
            {
                throw new NotSupportedException("Read-only collections cannot be modified.");
            }
        }

        public override int Add(AECMaterialCategory value)
        {
            throw new NotSupportedException("Read-only collections cannot be modified.");
        }

        public override void AddRange(AECMaterialCategoryList collection)
        {
            throw new NotSupportedException("Read-only collections cannot be modified.");
        }

        public override void AddRange(AECMaterialCategory[] array)
        {
            throw new NotSupportedException("Read-only collections cannot be modified.");
        }
        
        public override void Clear()
        {
            throw new NotSupportedException("Read-only collections cannot be modified.");
        }

        public override object Clone()
        {
            // base.Clone builds a plain list with its own Data, so the returned read-only view no
            // longer follows the source list the way the original view does.
            return new ReadOnlyAECMaterialCategoryList(((AECMaterialCategoryList)base.Clone())._data);
        }

        public override void Insert(int index, AECMaterialCategory value)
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
}
}
