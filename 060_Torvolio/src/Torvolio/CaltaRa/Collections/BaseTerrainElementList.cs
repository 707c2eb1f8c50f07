/*
 * Keeps a typed list of BaseTerrainElement in a shared Data object, where the first Count slots of
 * Items hold the elements and an IsUnique flag controls duplicate checks. Adding methods run the
 * uniqueness check first when the flag is set, then grow Items through Data.EnsureCapacity, write
 * the element and raise Count. Removing methods shift the tail left and set the freed slots to
 * null. IndexOf, which compares with ==, is what Contains, Remove and every uniqueness check rely
 * on, and the non-generic IList members cast their argument and forward to the typed ones.
 */
using System;
using System.Collections;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Collections
{
    public partial class BaseTerrainElementList : ICloneable
    {
        /// <summary>
        /// Returns the new element's index, which is the old Count because of the postfix
        /// increment: with Count 3 the value goes to Items[3], 3 is returned and Count becomes 4.
        /// </summary>
        public virtual int Add(BaseTerrainElement value)
        {
            if (_data.IsUnique)
            {
                EnsureUniqueCore(value);
            }

            var count = _data.Count;
            // A full array is grown before writing; EnsureCapacity doubles it, so a full 16-slot
            // array becomes 32.
            if (count == _data.Items.Length)
            {
                _data.EnsureCapacity(count + 1);
            }

            _data.Items [count] = value;
            return _data.Count++;
        }

        int IList.Add(object value)
        {
            return Add((BaseTerrainElement)value);
        }

        public virtual void AddRange(BaseTerrainElementList collection)
        {
            if (collection == null)
            {
                throw new BaseArgumentNullException("collection");
            }

            // Passes the source's Count rather than its array length, so only its live elements
            // are copied. When the source is this list, the array reference is taken before any
            // growth, so the copy still reads the original elements.
            AddRangeCore(collection._data.Items, collection.Count);
        }

        public virtual void AddRange(BaseTerrainElement[] array)
        {
            if (array == null)
            {
                throw new BaseArgumentNullException("array");
            }

            AddRangeCore(array, array.Length);
        }

        private void AddRangeCore(BaseTerrainElement[] array, int arrayCount)
        {
            if (arrayCount == 0)
            {
                return;
            }

            if (_data.IsUnique)
            {
                // This walks only the first arrayCount items, so for a list source the unused
                // slots past its Count are not checked.
                for (var i = 0; i < arrayCount; ++i)
                {
                    EnsureUniqueCore(array [i]);
                }
            }

            // Grows to at least the needed size, or to double the capacity if that is larger:
            // Count 10 in 16 slots plus 20 items needs 30, and doubling gives 32; plus 40 items
            // needs 50, which beats 32.
            if (_data.Count + arrayCount > _data.Items.Length)
            {
                _data.EnsureCapacity(_data.Count + arrayCount);
            }

            Array.Copy(array, 0, _data.Items, _data.Count, arrayCount);
            _data.Count += arrayCount;
        }

        /// <summary>
        /// Searches only the live range, so the list must already be sorted by the same comparer; a
        /// negative result is the bitwise complement of the insertion point.
        /// </summary>
        public int BinarySearch(BaseTerrainElement value, IComparer comparer)
        {
            return Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
        }

        public int BinarySearch(int index, int count, BaseTerrainElement value, IComparer comparer)
        {
            if (index < 0)
            {
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            }

            if (count < 0)
            {
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
            }

            // With Count 5, index 3 and count 3 give 6, which runs past the last element and is
            // rejected.
            if (index + count > _data.Count)
            {
                throw new ArgumentException("Arguments denote invalid range of elements.");
            }

            return Array.BinarySearch(_data.Items, index, count, value, comparer);
        }

        /// <summary>
        /// Nulls the used slots so the array keeps no references to removed elements; capacity is
        /// left unchanged.
        /// </summary>
        public virtual void Clear()
        {
            if (_data.Count == 0)
            {
                return;
            }

            Array.Clear(_data.Items, 0, _data.Count);
            _data.Count = 0;
        }

        /// <summary>
        /// Shallow copy: the new list's capacity equals Count, it holds the same element references
        /// and keeps the IsUnique setting.
        /// </summary>
        public virtual object Clone()
        {
            var collection = new BaseTerrainElementList(_data.Count);
            Array.Copy(_data.Items, 0, collection._data.Items, 0, _data.Count);
            collection._data.Count = _data.Count;
            collection._data.IsUnique = _data.IsUnique;
            return collection;
        }

        public bool Contains(BaseTerrainElement value)
        {
            return IndexOf(value) >= 0;
        }

        bool IList.Contains(object value)
        {
            return Contains((BaseTerrainElement)value);
        }

        /// <summary>
        /// Deep copy: each non-null element is cloned through BaseObject.Clone and nulls stay null;
        /// unlike Clone, IsUnique is not carried over, so the copy starts with it false.
        /// </summary>
        public BaseTerrainElementList Copy()
        {
            var count = _data.Count;

            var collection = new BaseTerrainElementList(count);
            var items = _data.Items;
            var cItems = collection._data.Items;
            for (var i = 0; i < count; ++i)
            {
                if (items [i] != null)
                {
                    cItems [i] = (BaseTerrainElement)((BaseObject)items [i]).Clone();
                }
            }

            collection._data.Count = count;
            return collection;
        }

        public void CopyTo(BaseTerrainElement[] array)
        {
            ((ICollection)this).CopyTo(array, 0);
        }

        public void CopyTo(BaseTerrainElement[] array, int arrayIndex)
        {
            ((ICollection)this).CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// CheckTargetArray rejects a null or multidimensional array and a range that is too small;
        /// with Count 3 and a 5-element array, arrayIndex 2 fits and 3 does not. An empty list with
        /// arrayIndex 0 passes even for an empty array.
        /// </summary>
        void ICollection.CopyTo(Array array, int arrayIndex)
        {
            _data.CheckTargetArray(array, arrayIndex);
            Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
        }

        /// <summary>
        /// The enumerator records Count when created and MoveNext throws once Count differs, so
        /// adding or removing during enumeration fails; it compares Count only.
        /// </summary>
        public IBaseTerrainElementEnumerator GetEnumerator()
        {
            return new Enumerator(_data);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return (IEnumerator)GetEnumerator();
        }

        /// <summary>
        /// Linear scan of the live slots that returns the first match; null gets its own loop so
        /// null entries can be found.
        /// </summary>
        public int IndexOf(BaseTerrainElement value)
        {
            var count = _data.Count;
            var items = _data.Items;

            if (value == null)
            {
                for (var i = 0; i < count; ++i)
                {
                    if (items [i] == null)
                    {
                        return i;
                    }
                }
            }
            else
            {
                for (var i = 0; i < count; ++i)
                {
                    if (value == items [i])
                    {
                        return i;
                    }
                }
            }

            return -1;
        }

        int IList.IndexOf(object value)
        {
            return IndexOf((BaseTerrainElement)value);
        }

        /// <summary>
        /// An index equal to Count appends. The uniqueness check runs before any growth or
        /// shifting, so a rejected value leaves the list unchanged.
        /// </summary>
        public virtual void Insert(int index, BaseTerrainElement value)
        {
            var count = _data.Count;
            if (index < 0)
            {
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
            }

            if (index > count)
            {
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");
            }

            if (_data.IsUnique)
            {
                EnsureUniqueCore(value);
            }

            if (count == _data.Items.Length)
            {
                _data.EnsureCapacity(count + 1);
            }

            // Opens a gap by moving the tail up one slot: with Count 4 and index 1, Items[1..3]
            // move to Items[2..4].
            if (index < count)
            {
                Array.Copy(_data.Items, index, _data.Items, index + 1, count - index);
            }

            _data.Items [index] = value;
            _data.Count++;
        }

        void IList.Insert(int index, object value)
        {
            Insert(index, (BaseTerrainElement)value);
        }

        /// <summary>
        /// The wrapper shares this list's Data rather than a copy, so later changes to the list
        /// show through it.
        /// </summary>
        public static BaseTerrainElementList ReadOnly(BaseTerrainElementList collection)
        {
            if (collection == null)
            {
                throw new BaseArgumentNullException("collection");
            }

            return new ReadOnlyBaseTerrainElementList(collection._data);
        }

        /// <summary>
        /// Removes only the first occurrence and does nothing when the value is absent.
        /// </summary>
        public void Remove(BaseTerrainElement value)
        {
            var index = IndexOf(value);
            if (index >= 0)
            {
                RemoveAt(index);
            }
        }

        void IList.Remove(object value)
        {
            Remove((BaseTerrainElement)value);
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

            // Count is lowered first so that count is the old last index: with Count 5 and index
            // 1, Items[2..4] move to Items[1..3] and then Items[4] is nulled.
            var count = --_data.Count;
            var items = _data.Items;
            if (index < count)
            {
                Array.Copy(items, index + 1, items, index, count - index);
            }

            items [count] = null;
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

            // With Count 8, index 2 and count 3, Count becomes 5, Items[5..7] move to Items[2..4]
            // and then Items[5..7] are cleared.
            _data.Count -= count;
            var items = _data.Items;
            if (index < _data.Count)
            {
                Array.Copy(items, index + count, items, index, _data.Count - index);
            }

            Array.Clear(items, _data.Count, count);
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

            // A range of zero or one element is already in its reversed order, so the call is
            // skipped.
            if (count > 1 && _data.Count > 1)
            {
                Array.Reverse(_data.Items, index, count);
            }
        }

        /// <summary>
        /// Without a comparer, Array.Sort relies on the elements' own IComparable implementation
        /// and throws InvalidOperationException if they lack one.
        /// </summary>
        public virtual void Sort()
        {
            if (_data.Count > 1)
            {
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

        public BaseTerrainElement[] ToArray()
        {
            var array = new BaseTerrainElement[_data.Count];
            Array.Copy(_data.Items, array, _data.Count);
            return array;
        }

        /// <summary>
        /// SetCapacity replaces a zero request with DefaultCapacity, so trimming an empty list
        /// leaves 16 slots unless its array already has length zero.
        /// </summary>
        public virtual void TrimToSize()
        {
            _data.SetCapacity(_data.Count);
        }

        /// <summary>
        /// Checks the whole list by testing, from the last element down to index 1, whether an
        /// element's first occurrence is earlier than its own index; this takes quadratic time. The
        /// IsUnique setter calls it before setting the flag, so a failure leaves uniqueness off.
        /// </summary>
        private void EnsureUniqueCore()
        {
            var items = _data.Items;
            for (var i = _data.Count - 1; i > 0; --i)
            {
                if (IndexOf(items [i]) < i)
                {
                    throw new InvalidOperationException("Collection cannot contain duplicate elements.");
                }
            }
        }

        /// <summary>
        /// Used before adding, so any existing equal element, null included, blocks the new one.
        /// </summary>
        private void EnsureUniqueCore(BaseTerrainElement value)
        {
            if (IndexOf(value) >= 0)
            {
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
            }
        }

        /// <summary>
        /// Used by the indexer setter. It ignores a match at the slot being replaced, so writing an
        /// element back into its own position is allowed.
        /// </summary>
        private void EnsureUniqueCore(BaseTerrainElement value, int index)
        {
            var index2 = IndexOf(value);
            if (index2 >= 0 && index2 != index)
            {
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
            }
        }
    }
}
