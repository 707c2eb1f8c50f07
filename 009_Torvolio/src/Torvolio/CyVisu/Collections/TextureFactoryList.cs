/*
 * A growable, array-backed list of ITextureFactory references that can be used through its own
 * typed members or through IList and ICollection. All state lives in one Data object: the backing
 * array, the live count and the uniqueness flag. Read-only wrappers and enumerators hold that same
 * Data object rather than a copy, so they see later changes made through the source list. When
 * IsUnique is on, adding, inserting and assigning reject a value that is already present, matched
 * by reference. Enumerators treat Count as their version, and capacity grows by doubling, starting
 * at 16 slots when the array is empty.
 */
using System;
using System.Collections;
using NineRays.Obfuscator;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.CyMath;

#pragma warning disable 1591

namespace Torvolio.CyVisu.Collections {
    [Serializable]
    public class TextureFactoryList : ITextureFactoryList, IList, ICloneable {
        /// <summary>
        /// The only state of the list. It is also the SyncRoot, and the same instance is shared
        /// with every read-only wrapper and enumerator built from this list.
        /// </summary>
        [NotObfuscate]
        private readonly Data _data;
        
        // ---------------------------------------------
        
        // Private constructor.
        // WARNING: it assigns _data with provided argument, not with its clone
        
        private TextureFactoryList(Data data) {
            // Only the read-only wrapper uses this constructor. The wrapper and its source
            // therefore use one backing array, so items added to the source later also appear in
            // the wrapper.
            _data = data;
        }
        
        // ---------------------------------------------
        
        public TextureFactoryList() {
            // A new list starts with Count 0, uniqueness off and 16 empty slots.
            _data = new Data();
            _data.Items =
                new ITextureFactory[Data.DefaultCapacity];
        }
        
        // ---------------------------------------------
        
        public TextureFactoryList(int capacity) {
            // Zero is accepted and creates an empty array. The first Add then grows it to 16 slots
            // through EnsureCapacity.
            if( capacity < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "capacity", capacity,
                    "Argument cannot be negative.");
            
            _data = new Data();
            _data.Items =
                new ITextureFactory[capacity];
        }
        
        // ---------------------------------------------
        
        public TextureFactoryList(
            TextureFactoryList collection
        ) {
            if( collection == null )
                throw new BaseArgumentNullException("collection");
            
            _data = new Data();
            // The array is sized to exactly the source count, so AddRangeUnchecked never has to
            // grow it. Uniqueness is off on a new list, so no duplicate checks run here.
            _data.Items = new ITextureFactory[
                collection.Count];
            
            // Only the first Count slots of the source are copied, never its spare capacity. The
            // IsUnique flag of the source is not carried over.
            AddRangeUnchecked(collection._data.Items,
                collection.Count);
        }
        
        // ---------------------------------------------
        
        public TextureFactoryList(ITextureFactory[] array) {
            if( array == null )
                throw new BaseArgumentNullException("array");
            
            _data = new Data();
            _data.Items = new ITextureFactory[
                array.Length];
            
            // Null elements in the array are copied as they are.
            AddRangeUnchecked(array, array.Length);
        }
        
        // ---------------------------------------------
        
        public virtual int Capacity {
            get {
                return _data.Items.Length;
            }
            set {
                // This guard stops SetCapacity from getting an array too small for the live items.
                // Note that setting Capacity to 0 on an empty list makes a 16-slot array, so
                // Capacity then reads back 16.
                if( value < _data.Count )
                    throw new BaseArgumentOutOfRangeException(
                        "Capacity", value,
                        "Value cannot be less than Count.");
                
                _data.SetCapacity(value);
            }
        }
        
        // ---------------------------------------------
        
        public int Count {
            get {
                return _data.Count;
            }
        }
        
        // ---------------------------------------------
        
        public virtual bool IsFixedSize {
            get { return false; }
        }
        
        public virtual bool IsReadOnly {
            get { return false; }
        }
        
        /// <summary>
        /// Access is never synchronized. Callers that share the list across threads must lock
        /// SyncRoot themselves.
        /// </summary>
        public bool IsSynchronized {
            get { return false; }
        }
        
        // ---------------------------------------------
        
        public virtual bool IsUnique {
            get {
                return _data.IsUnique;
            }
            set {
                // Setting the value it already has does nothing, which avoids the quadratic
                // duplicate scan.
                if( value == _data.IsUnique )
                    return;
                
                // The existing items are checked before the flag is turned on. If a duplicate is
                // found, InvalidOperationException is thrown and the flag stays off.
                if( value )    // need to test existing
                    CheckUnique();
                
                _data.IsUnique = value;
            }
        }
        
        // ---------------------------------------------
        
        public virtual ITextureFactory this[int index] {
            get {
                // Both bounds are checked against Count, not Capacity, so the spare null slots
                // past Count can never be read.
                if( index < 0 )
                    throw new BaseArgumentOutOfRangeException(
                        "index", index,
                        "TextureFactoryCollection.get[]: "
                            + "Argument cannot be negative.");
                
                if( index >= _data.Count )
                    throw new BaseArgumentOutOfRangeException(
                        "index", index,
                        "TextureFactoryCollection.get[]: "
                            + "Argument must be less than Count.");
                
                return _data.Items[index];
            }
            set {
                if( index < 0 )
                    throw new BaseArgumentOutOfRangeException(
                        "index", index,
                        "TextureFactoryCollection.set[]: "
                            + "Argument cannot be negative.");
                
                if( index >= _data.Count )
                    throw new BaseArgumentOutOfRangeException(
                        "index", index,
                        "TextureFactoryCollection.set[]: "
                            + "Argument must be less than Count.");
                
                // The index-aware check lets a value be written back to the slot it already
                // occupies. For example, list[2] = list[2] passes, but assigning the value stored
                // at index 0 to index 2 throws.
                if( _data.IsUnique )
                    CheckUnique(value, index);
                
                // Replacing an element does not change Count, so an enumeration already in
                // progress is not invalidated by it.
                _data.Items[index] = value;
            }
        }
        
        // ---------------------------------------------
        
        object IList.this[int index] {
            get {
                return this[index];
            }
            set {
                // The cast throws InvalidCastException for a non-null object that is not an
                // ITextureFactory. A null passes the cast.
                this[index] = (ITextureFactory) value;
            }
        }
        
        // ---------------------------------------------
        
        public object SyncRoot {
            get {
                // Returning the Data instance means a read-only wrapper and its source list share
                // one lock object.
                return _data;
            }
        }
        
        // ---------------------------------------------
        
        public virtual int Add(ITextureFactory value) {
            // The duplicate check is a linear IndexOf scan, so each Add to a unique list costs
            // time proportional to Count.
            if( _data.IsUnique )
                CheckUnique(value);
            
            // count is both the first spare slot and the index that Add returns.
            int count = _data.Count;
            // The array grows only when it is full. For example, Count 16 in 16 slots grows to 32
            // slots.
            if( count == _data.Items.Length )
                _data.EnsureCapacity(count + 1);
            
            _data.Items[count] = value;
            
            // The post-increment returns the index just written. Adding to a list of 3 returns 3
            // and leaves Count at 4.
            return _data.Count++;
        }
        
        // ---------------------------------------------
        
        int IList.Add(object value) {
            return this.Add((ITextureFactory) value);
        }
        
        // ---------------------------------------------
        
        public virtual void AddRange(
            TextureFactoryList collection
        ) {
            if( collection == null )
                throw new BaseArgumentNullException("collection");
            
            // Passing the list itself appends a copy of its current items, because the count is
            // read before copying. On a unique list this throws, since every item is already
            // present.
            AddRangeUnchecked(collection._data.Items,
                collection.Count);
        }
        
        // ---------------------------------------------
        
        public virtual void AddRange(
            ITextureFactory[] array
        ) {
            if( array == null )
                throw new BaseArgumentNullException("array");
            
            AddRangeUnchecked(array, array.Length);
        }
        
        // ---------------------------------------------
        
        public int BinarySearch(ITextureFactory value,
            IComparer comparer
        ) {
            // The search covers only the live range, and the list must already be sorted with the
            // same comparer. When the value is not found, the result is negative: the bitwise
            // complement of the index where it would go.
            return Array.BinarySearch(_data.Items, 0, _data.Count,
                value, comparer);
        }
        
        // ---------------------------------------------
        
        public int BinarySearch(int index, int count,
            ITextureFactory value, IComparer comparer
        ) {
            if( index < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "index", index,
                    "Argument cannot be negative.");
            
            if( count < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "count", count,
                    "Argument cannot be negative.");
            
            // The range must end at or before Count. With Count 5, index 3 and count 2 end exactly
            // at 5 and are accepted, while count 3 is rejected.
            if( index + count > _data.Count )
                throw new ArgumentException(
                    "Arguments denote invalid range of elements.");
            
            return Array.BinarySearch(_data.Items, index,
                count, value, comparer);
        }
        
        // ---------------------------------------------
        
        public virtual void Clear() {
            // Clearing an empty list returns straight away.
            if( _data.Count == 0 )
                return;
            
            // The used slots are set to null so the list stops holding references to removed
            // factories. Capacity stays the same.
            Array.Clear(_data.Items, 0, _data.Count);
            _data.Count = 0;
        }
        
        // ---------------------------------------------
        
        public virtual object Clone() {
            // The new array is sized to Count, so an empty clone has a zero-length array that
            // grows to 16 on its first Add. Only references are copied, so the clone and the
            // original share their factory objects.
            var v = new TextureFactoryList(_data.Count);
            Array.Copy(_data.Items, 0, v._data.Items, 0,
                _data.Count);
            v._data.Count = _data.Count;
            // The clone keeps the uniqueness flag. It is set directly, with no scan, because the
            // copied items already satisfy it.
            v._data.IsUnique = _data.IsUnique;
            return v;
        }
        
        // ---------------------------------------------
        
        public bool Contains(ITextureFactory value) {
            // Membership is decided by reference through IndexOf, never by Equals.
            return (this.IndexOf(value) >= 0);
        }
        
        // ---------------------------------------------
        
        bool IList.Contains(object value) {
            return this.Contains((ITextureFactory) value);
        }
        
        // ---------------------------------------------
        
        public void CopyTo(ITextureFactory[] array) {
            ((ICollection)this).CopyTo(array, 0);
        }
        
        // ---------------------------------------------
        
        public void CopyTo(ITextureFactory[] array,
            int arrayIndex
        ) {
            ((ICollection)this).CopyTo(array, arrayIndex);
        }
        
        // ---------------------------------------------
        
        void ICollection.CopyTo(Array array,
            int arrayIndex
        ) {
            // The target array is validated before the copy. Array.Copy can still throw if the
            // array's element type cannot hold ITextureFactory.
            _data.CheckTargetArray(array, arrayIndex);
            Array.Copy(_data.Items, 0, array, arrayIndex,
                _data.Count);
        }
        
        // ---------------------------------------------
        
        public ITextureFactoryEnumerator GetEnumerator() {
            // The enumerator reads the shared Data as it changes and records the Count at the
            // moment of this call.
            return new ListEnumerator(_data);
        }
        
        // ---------------------------------------------
        
        IEnumerator IEnumerable.GetEnumerator() {
            // The cast always succeeds because ListEnumerator also implements IEnumerator.
            return (IEnumerator) this.GetEnumerator();
        }
        
        // ---------------------------------------------
        
        public int IndexOf(ITextureFactory value) {
            // Values are compared with == on an interface type, which is a reference comparison.
            // Two distinct factories that are equal by Equals count as different items.
            int count = _data.Count;
            ITextureFactory[] vs = _data.Items;

            // A null value matches the first null slot, so nulls can be stored and found. A unique
            // list can hold at most one null.
            if( value == null )
                {
                    for( int i = 0; i < count; i++ )
                        {
                            if (vs[i] == null)
                                return i;
                        }
                    return -1;
                }

            for( int i = 0; i < count; i++ )
                {
                    if( value == vs[i] )
                        return i;
                }
            return -1;
        }
        
        // ---------------------------------------------
        
        int IList.IndexOf(object value) {
            return this.IndexOf((ITextureFactory) value);
        }
        
        // ---------------------------------------------
        
        public virtual void Insert(int index, ITextureFactory value) {
            int count = _data.Count;
            
            if( index < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "index", index,
                    "Argument cannot be negative.");
            
            // An index equal to Count is allowed and simply appends.
            if( index > count )
                throw new BaseArgumentOutOfRangeException(
                    "index", index,
                    "Argument cannot exceed Count.");
            
            if( _data.IsUnique )
                CheckUnique(value);
            
            // The array is grown before the shift so that the slot at index count exists for the
            // moved tail.
            if( count == _data.Items.Length )
                _data.EnsureCapacity(count+1);
            
            // The tail moves right by one. With Count 4 and index 1, items 1 to 3 move to slots 2
            // to 4.
            if( index < count )
                Array.Copy(_data.Items, index, _data.Items,
                    index+1, count-index);
            _data.Items[index] = value;
            
            _data.Count++;
        }
        
        // ---------------------------------------------
        
        void IList.Insert(int index, object value) {
            Insert(index, (ITextureFactory) value);
        }
        
        // ---------------------------------------------
        
        public static TextureFactoryList ReadOnly(
            TextureFactoryList collection
        ) {
            if( collection == null )
                throw new BaseArgumentNullException(
                    "collection");
            
            // The wrapper gets the same Data, not a copy. Later writes through the original list
            // show through the wrapper.
            return new ReadOnlyTextureFactoryList(
                collection._data);
        }
        
        // ---------------------------------------------
        
        public void Remove(ITextureFactory value) {
            // Only the first match by reference is removed. A value that is not present is ignored
            // and no error is raised.
            int index = this.IndexOf(value);
            
            if( index >= 0 )
                this.RemoveAt(index);
        }
        
        // ---------------------------------------------
        
        void IList.Remove(object value) {
            this.Remove((ITextureFactory) value);
        }
        
        // ---------------------------------------------
        
        public virtual void RemoveAt(int index) {
            if( index < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "index", index,
                    "Argument cannot be negative.");
            
            if( index >= _data.Count )
                throw new BaseArgumentOutOfRangeException(
                    "index", index,
                    "Argument must be less than Count.");
            
            // After the decrement, lastIndex is the new Count and also the index of the old last slot.
            int lastIndex = --_data.Count;
            var vs = _data.Items;
            
            // The tail moves left by one. With Count 5 and index 1, lastIndex is 4, items 2 to 4
            // move to slots 1 to 3, and then slot 4 is cleared.
            if( index < lastIndex )
                Array.Copy(vs, index+1, vs, index, lastIndex-index);
            
            // The vacated last slot is set to null so the list no longer holds that reference.
            vs[lastIndex] = null;
        }
        
        // ---------------------------------------------
        
        public virtual void RemoveRange(int index, int count) {
            if( index < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "index", index,
                    "Argument cannot be negative.");
            
            if( count < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "count", count,
                    "Argument cannot be negative.");
            
            if( index + count > _data.Count )
                throw new ArgumentException(
                    "Arguments denote invalid range of elements.");
            
            // An empty range returns after the checks have run, so invalid arguments still throw.
            if( count == 0 )
                return;
            
            // Count is reduced first, so it now marks where the surviving tail ends. With Count 10
            // and RemoveRange(2, 3), Count becomes 7, items 5 to 9 move to slots 2 to 6, and slots
            // 7 to 9 are cleared.
            _data.Count -= count;
            
            if( index < _data.Count )
                Array.Copy(_data.Items, index+count,
                    _data.Items, index,
                    _data.Count-index);
            Array.Clear(_data.Items, _data.Count, count);
        }
        
        // ---------------------------------------------
        
        public virtual void Reverse() {
            // Only the live range is reversed, so the spare null slots stay at the end.
            if( _data.Count > 1 )
                Array.Reverse(_data.Items, 0, _data.Count);
        }
        
        // ---------------------------------------------
        
        public virtual void Reverse(int index, int count) {
            if( index < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "index", index,
                    "Argument cannot be negative.");
            
            if( count < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "count", count,
                    "Argument cannot be negative.");
            
            if( index + count > _data.Count )
                throw new ArgumentException(
                    "Arguments denote invalid range of elements.");
            
            // A range with fewer than two items is already in its reversed order, so nothing is
            // done.
            if( count > 1 && _data.Count > 1 )
                Array.Reverse(_data.Items, index, count);
        }
        
        // ---------------------------------------------
        
        public virtual void Sort() {
            // This sort uses the elements' default comparer and works only on live slots, which
            // keeps the spare nulls out of the comparison. Uniqueness is not checked again,
            // because sorting only reorders the same items.
            if( _data.Count > 1 )
                Array.Sort<ITextureFactory>(_data.Items, 0,
                    _data.Count);
        }
        
        // ---------------------------------------------
        
        public virtual void Sort(IComparer comparer) {
            // A null comparer makes Array.Sort fall back to each element's IComparable
            // implementation.
            if( _data.Count > 1 )
                Array.Sort(_data.Items, 0, _data.Count, comparer);
        }
        
        // ---------------------------------------------
        
        public virtual void Sort(int index, int count,
            IComparer comparer
        ) {
            if( index < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "index", index,
                    "Argument cannot be negative.");
            
            if( count < 0 )
                throw new BaseArgumentOutOfRangeException(
                    "count", count,
                    "Argument cannot be negative.");
            
            if( index + count > _data.Count )
                throw new ArgumentException(
                    "Arguments denote invalid range of elements.");
            
            if( count > 1 && _data.Count > 1 )
                Array.Sort(_data.Items, index, count, comparer);
        }
        
        // ---------------------------------------------
        
        public ITextureFactory[] ToArray() {
            // The result is an exact-size copy, so later changes to the list do not affect it.
            var array = new ITextureFactory[_data.Count];
            Array.Copy(_data.Items, array, _data.Count);
            return array;
        }
        
        // ---------------------------------------------
        
        public virtual void TrimToSize() {
            // On an empty list this produces a 16-slot array, not an empty one, because
            // SetCapacity treats 0 specially.
            _data.SetCapacity(_data.Count);
        }
        
        // ---------------------------------------------
        
        private void AddRangeUnchecked(ITextureFactory[] array, int count) {
            // An empty batch is a no-op, even on a unique list.
            if( count == 0 )
                return;
            
            if( _data.IsUnique )
                {
                    // Each element is compared with what the list already holds and with the
                    // ones before it in the same batch.
                    for( int i = 0; i < count; i++ ) {
                        CheckUnique(array[i]);
                        // The check within the batch uses Array.IndexOf, which compares with
                        // Equals, while the check against the list uses IndexOf, which compares
                        // references. Every element is validated before anything is copied, so a
                        // batch that fails adds nothing.
                        if( Array.IndexOf(array, array[i], 0, i) >= 0 )
                            throw new NotSupportedException(
                                "Unique collections cannot contain "
                                    + "duplicate elements.");
                    }
                }
            
            // The array grows once for the whole batch. With Count 10 in 16 slots, adding 20 calls
            // EnsureCapacity(30), and doubling gives 32 slots.
            if( _data.Count + count > _data.Items.Length )
                _data.EnsureCapacity(_data.Count + count);
            
            Array.Copy(array, 0, _data.Items, _data.Count, count);
            _data.Count += count;
        }
        
        // ---------------------------------------------
        
        private void CheckUnique() {
            var data = _data.Items;
            
            // The scan runs from the end down to index 1. IndexOf returns the earliest match, so a
            // result below i means the same reference appears earlier. Index 0 never needs
            // checking, and the cost grows with the square of Count.
            for( int i = _data.Count-1; i > 0; i-- )
                if( this.IndexOf(data[i]) < i )
                    throw new System.InvalidOperationException(
                        "Collection cannot contain "
                            + "duplicate elements.");
        }
        
        // ---------------------------------------------
        
        private void CheckUnique(ITextureFactory value) {
            // Add, Insert and AddRange use this check. It throws NotSupportedException, while the
            // full scan throws InvalidOperationException.
            if( this.IndexOf(value) >= 0 )
                throw new NotSupportedException(
                    "Unique collections cannot contain "
                        + "duplicate elements.");
        }
        
        // ---------------------------------------------
        
        private void CheckUnique(
            ITextureFactory value,
            int indexOfValue
        ) {
            int existingIndex = this.IndexOf(value);
            
            // The slot that is about to be overwritten is excluded from the duplicate test.
            if( (existingIndex >= 0) && (existingIndex != indexOfValue) )
                throw new NotSupportedException(
                    "Unique collections cannot contain "
                        + "duplicate elements.");
        }
        
        // - - - - - - - - - - - - - - - - - - - - - - -
        // private elementary types
        
        [Serializable]
        [NotObfuscate]
        private sealed class Data {
            public Data() {
            }
            
            /// <summary>
            /// This is the starting size for new lists, for growth from a zero-length array, and
            /// for any request of capacity 0.
            /// </summary>
            [NotObfuscate]
            public const int DefaultCapacity = 16;
            
            /// <summary>
            /// The length of this array is the capacity. Slots at Count and beyond are kept null.
            /// </summary>
            [NotObfuscate]
            public ITextureFactory[] Items;
            
            /// <summary>
            /// This is the number of live items, and it also serves as the version number that
            /// enumerators compare against.
            /// </summary>
            [NotObfuscate]
            public int Count;
            
            [NotObfuscate]
            public bool IsUnique;
            
            // check is used in ICollection.CopyTo
            public void CheckTargetArray(Array array,
                int arrayIndex
            ) {
                if( array == null )
                    throw new BaseArgumentNullException("array");
                
                #pragma warning disable 1634, 1691
                if( array.Rank > 1 )
                    throw new ArgumentException(
                        "Argument cannot be multidimensional.",
                        "array");
                
                // An empty list can be copied to index 0 of any array, even a zero-length one,
                // which the arrayIndex >= array.Length check below would otherwise reject.
                if( arrayIndex == 0 && Count == 0 )
                    return;  // tolerate zeroing of empty collections
                
                if( arrayIndex < 0 )
                    throw new BaseArgumentOutOfRangeException(
                        "arrayIndex", arrayIndex,
                        "Argument cannot be negative.");
                
                if( arrayIndex >= array.Length )
                    throw new ArgumentException(
                        "Argument must be less than array length.",
                        "arrayIndex");
                
                if( Count > array.Length-arrayIndex )
                    throw new ArgumentException(
                        "Argument section must be large enough "
                            + "for collection.", "array");
                #pragma warning restore 1634, 1691
            }
            
            public void EnsureCapacity(int minimum) {
                // Growth doubles the array, for example 16 to 32 slots. A zero-length array grows
                // to 16 instead.
                int capacity = (Items.Length == 0
                    ? Data.DefaultCapacity : Items.Length * 2);

                // When doubling is still too small, the exact minimum requested is used instead.
                if( capacity < minimum ) capacity = minimum;

                SetCapacity(capacity);
            }
            
            public void SetCapacity(int capacity) {
                if( capacity == Items.Length )
                    return;
                
                // A request for zero slots produces 16 slots, not an empty array.
                if( capacity == 0 ) {
                    Items = new ITextureFactory[DefaultCapacity];
                    return;
                }
                
                var array = new ITextureFactory[capacity];
                // Only the live items are copied. The new slots past Count start as null.
                Array.Copy(Items, array, Count);
                Items = array;
            }
        }
        
        /// <summary>
        /// This enumerator walks the shared Data directly, with no copy. It detects changes only
        /// when they alter Count.
        /// </summary>
        [Serializable]
        private sealed  class ListEnumerator
            : ITextureFactoryEnumerator, IEnumerator {
            
            // ============================================
            
            private readonly Data data;
            private int version;
            private int index;
            
            internal ListEnumerator(Data data) {
                this.data = data;
                // Count at creation serves as the version. Changes that leave Count the same, such
                // as assignment, Sort, Reverse, or a Remove followed by an Add, are not detected.
                this.version = data.Count;
                this.index = -1;
            }
            
            // ============================================
            
            public ITextureFactory Current {
                get {
                    // Current is checked against the live Count, so reading it before the first
                    // MoveNext or after the end throws.
                    if( index < 0 || index >= data.Count )
                        throw new InvalidOperationException(
                            "Enumerator is not on a collection element.");
                    
                    return data.Items[index];
                }
            }
            
            // ============================================
            
            object IEnumerator.Current {
                get {
                    return this.Current;
                }
            }
            
            // ============================================
            
            public bool MoveNext() {
                // Any change in Count since creation or the last Reset makes MoveNext throw.
                if( version != data.Count )
                    throw new InvalidOperationException(
                        "Enumerator invalidated by modification "
                            + "to collection.");
                
                // Iteration stops at the recorded count. With Count 3, MoveNext returns true for
                // indexes 0, 1 and 2, then false when the index reaches 3.
                return (++index < version);
            }
            
            // ============================================
            
            public void Reset() {
                // Reset records the current Count again, so it accepts changes made since the
                // enumerator was created.
                version = data.Count;
                index = -1;
            }
        }
        
        // - - - - - - - - - - - - - - - - - - - - - - -
        
        private sealed class ReadOnlyTextureFactoryList
            : TextureFactoryList {
            
            /// <summary>
            /// The wrapper keeps the source's Data, so it always shows the source's current items.
            /// </summary>
            public ReadOnlyTextureFactoryList(Data data)
                : base(data) {
            }
            
            public override int Capacity {
                get {
                    return base.Capacity;
                }
                set {
                    throw new NotSupportedException(
                        "Read-only collections "
                            + "cannot be modified.");
                }
            }
            
            /// <summary>
            /// The wrapper reports a fixed size, which matches its Add, Insert and Remove members
            /// all throwing.
            /// </summary>
            public override bool IsFixedSize {
                get { return true; }
            }
            
            public override bool IsReadOnly {
                get { return true; }
            }
            
            public override bool IsUnique {
                get {
                    return base.IsUnique;
                }
                set {
                    throw new NotSupportedException(
                        "Read-only collections "
                            + "cannot be modified.");
                }
            }
            
            public override ITextureFactory this[int index] {
                get {
                    return base[index];
                }
                set {
                    throw new NotSupportedException(
                        "Read-only collections "
                            + "cannot be modified.");
                }
            }
            
            public override int Add(ITextureFactory value) {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            public override void AddRange(
                TextureFactoryList collection
            ) {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            public override void AddRange(ITextureFactory[] array) {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            public override void Clear() {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            /// <summary>
            /// The clone is a read-only wrapper around a fresh, independent copy of the items.
            /// Changes made later to the source no longer show in this clone.
            /// </summary>
            public override object Clone() {
                return new ReadOnlyTextureFactoryList(
                    ((TextureFactoryList)base.Clone())._data);
            }
            
            public override void Insert(int index, ITextureFactory value) {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            /// <summary>
            /// Remove(value) reaches this override through RemoveAt, so it throws only when the
            /// value is present. Removing a value that is not in the list returns without error.
            /// </summary>
            public override void RemoveAt(int index) {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            public override void RemoveRange(int index, int count) {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            public override void Reverse() {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            public override void Reverse(int index, int count) {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            public override void Sort() {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            public override void Sort(IComparer comparer) {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            public override void Sort(int index, int count,
                IComparer comparer
            ) {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
            public override void TrimToSize() {
                throw new NotSupportedException(
                    "Read-only collections cannot be modified.");
            }
            
        }
    }
} // namespace Torvolio.CyVisu.Collections
