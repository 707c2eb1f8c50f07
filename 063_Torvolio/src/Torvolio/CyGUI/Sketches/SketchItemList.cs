/*
 * Stores SketchItems in a growable array and adds list behaviour, an option to reject repeated
 * references, and a read-only view. All list state lives in one private Data object: the array,
 * the count and the uniqueness flag. The writable list, its enumerators and any wrapper made by
 * ReadOnly all hold that same Data, so changes made through the writable list show through the
 * others. Adding paths run the uniqueness check first, then grow the array through
 * Data.EnsureCapacity, then write past Count. Removal paths shift the tail down and null the slots
 * they free. Lookups, including the duplicate checks, compare references, not Equals.
 */
using System;
using System.Collections;
using Torvolio.PrilaZo;
using NineRays.Obfuscator;

namespace Torvolio.CyGUI.Sketches;

[Serializable]
public class SketchItemList : ISketchItemList, ISketchItemCollection, IList, ICollection, IEnumerable, ICloneable
{
	/// <summary>
	/// Items.Length is the capacity, and only the first Count slots hold list items. Clear and the
	/// removal methods null every slot they vacate.
	/// </summary>
	[Serializable]
	[NotObfuscate]
	private sealed class Data
	{
		[NotObfuscate]
		public const int DefaultCapacity = 16;

		[NotObfuscate]
		public SketchItem[] Items;

		[NotObfuscate]
		public int Count;

		[NotObfuscate]
		public bool IsUnique;

		/// <summary>
		/// Checks a CopyTo target before any element is written, so a bad call throws without
		/// copying part of the list. An empty list copying to index 0 returns early, which lets a
		/// zero-length array pass the index-below-length check. Example: with Count 3, array length
		/// 5 and arrayIndex 3 there is room for only 2, so it throws.
		/// </summary>
		public void CheckTargetArray(Array array, int arrayIndex)
		{
			if (array == null)
			{
				throw new BaseArgumentNullException("array");
			}
			if (array.Rank > 1)
			{
				throw new BaseArgumentException("Argument cannot be multidimensional.", "array");
			}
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
				throw new BaseArgumentException("Argument must be less than array length.", "arrayIndex");
			}
			if (Count > array.Length - arrayIndex)
			{
				throw new BaseArgumentException("Argument section must be large enough for collection.", "array");
			}
		}

		/// <summary>
		/// Doubles the array, or starts at DefaultCapacity from an empty one, but never goes below
		/// minimum. Example: length 16 and minimum 17 gives 32. Length 16, Count 16 and an AddRange
		/// of 40 asks for 56, which is above 32, so the result is 56.
		/// </summary>
		public void EnsureCapacity(int minimum)
		{
			int newCapacity = ((Items.Length != 0) ? (Items.Length * 2) : DefaultCapacity);
			if (newCapacity < minimum)
			{
				newCapacity = minimum;
			}
			SetCapacity(newCapacity);
		}

		/// <summary>
		/// Makes a new array and copies the first Count items into it; callers keep capacity at or
		/// above Count. A request for 0 gives a DefaultCapacity array, not an empty one.
		/// </summary>
		public void SetCapacity(int capacity)
		{
			if (capacity == Items.Length)
			{
				return;
			}
			if (capacity == 0)
			{
				Items = new SketchItem[DefaultCapacity];
				return;
			}
			SketchItem[] array = new SketchItem[capacity];
			Array.Copy(Items, array, Count);
			Items = array;
		}
	}

	/// <summary>
	/// Reads the shared Data directly, not a copy. Its version snapshot is Count, so only a change
	/// in Count since creation or Reset makes MoveNext throw.
	/// </summary>
	[Serializable]
	private sealed class SketchItemEnumerator : ISketchItemEnumerator, IEnumerator
	{
		private readonly Data data;

		private int version;

		private int index;

		public SketchItem Current
		{
			get
			{
				// Throws before the first MoveNext, when index is -1, and after MoveNext has
				// returned false, when index equals Count.
				if (index < 0 || index >= data.Count)
				{
					throw new InvalidOperationException("Enumerator is not on a collection element.");
				}
				return data.Items[index];
			}
		}

		object IEnumerator.Current => Current;

		internal SketchItemEnumerator(Data data)
		{
			this.data = data;
			version = data.Count;
			index = -1;
		}

		public bool MoveNext()
		{
			if (version != data.Count)
			{
				throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
			}
			// The pre-increment moves before comparing, so the first call lands on index 0. For
			// Count 2 the calls return true, true, false.
			return ++index < version;
		}

		public void Reset()
		{
			version = data.Count;
			index = -1;
		}
	}

	/// <summary>
	/// A read-only view over another list's Data. Every mutator throws, while reads go to the
	/// shared storage, so the view reflects later changes made through the writable list. Remove
	/// still throws, through the overridden RemoveAt, when the item is present.
	/// </summary>
	private sealed class FixedSketchItemList : SketchItemList
	{
		public override int Capacity
		{
			get
			{
				return base.Capacity;
			}
			set
			{
				throw new BaseNotSupportedException("Read-only collections cannot be modified.");
			}
		}

		public override bool IsFixedSize => true;

		public override bool IsReadOnly => true;

		public override bool IsUnique
		{
			get
			{
				return base.IsUnique;
			}
			set
			{
				throw new BaseNotSupportedException("Read-only collections cannot be modified.");
			}
		}

		public override SketchItem this[int index]
		{
			get
			{
				return base[index];
			}
			set
			{
				throw new BaseNotSupportedException("Read-only collections cannot be modified.");
			}
		}

		public FixedSketchItemList(Data data)
			: base(data)
		{
		}

		public override int Add(SketchItem value)
		{
			throw new BaseNotSupportedException("Read-only collections cannot be modified.");
		}

		public override void AddRange(SketchItemList collection)
		{
			throw new BaseNotSupportedException("Read-only collections cannot be modified.");
		}

		public override void AddRange(SketchItem[] array)
		{
			throw new BaseNotSupportedException("Read-only collections cannot be modified.");
		}

		public override void Clear()
		{
			throw new BaseNotSupportedException("Read-only collections cannot be modified.");
		}

		/// <summary>
		/// Copies the storage through the base Clone and wraps the copy, so the clone is read-only
		/// but no longer follows the source list.
		/// </summary>
		public override object Clone()
		{
			return new FixedSketchItemList(((SketchItemList)base.Clone()).data);
		}

		public override void Insert(int index, SketchItem value)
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

	/// <summary>
	/// Never replaced after construction; ReadOnly views and enumerators depend on holding this
	/// same instance.
	/// </summary>
	[NotObfuscate]
	private readonly Data data;

	public virtual int Capacity
	{
		get
		{
			return data.Items.Length;
		}
		set
		{
			// Refusing values below Count means a capacity change never drops items.
			if (value < data.Count)
			{
				throw new BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");
			}
			data.SetCapacity(value);
		}
	}

	public int Count => data.Count;

	public virtual bool IsFixedSize => false;

	public virtual bool IsReadOnly => false;

	public bool IsSynchronized => false;

	public virtual bool IsUnique
	{
		get
		{
			return data.IsUnique;
		}
		set
		{
			// Turning the flag on scans the existing items first and throws, with the flag still
			// off, if any reference repeats. Turning it off needs no check.
			if (value != data.IsUnique)
			{
				if (value)
				{
					CheckUniqueState();
				}
				data.IsUnique = value;
			}
		}
	}

	public virtual SketchItem this[int index]
	{
		get
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			}
			if (index >= data.Count)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
			}
			return data.Items[index];
		}
		set
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			}
			if (index >= data.Count)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
			}
			// The ignoreIndex overload lets an item be written back to the slot it already holds
			// without counting as its own duplicate.
			if (data.IsUnique)
			{
				CheckUniqueState(value, index);
			}
			data.Items[index] = value;
		}
	}

	object IList.this[int index]
	{
		get
		{
			return this[index];
		}
		set
		{
			// The cast throws InvalidCastException for a value that is not a SketchItem; the other
			// object-typed IList members behave the same way.
			this[index] = (SketchItem)value;
		}
	}

	/// <summary>
	/// Returns the shared Data, so locking it on a read-only view and on its source list takes the
	/// same lock. The list itself takes no locks.
	/// </summary>
	public object SyncRoot => data;

	/// <summary>
	/// Used by FixedSketchItemList to share an existing Data instead of making a new one.
	/// </summary>
	private SketchItemList(Data data)
	{
		this.data = data;
	}

	public SketchItemList()
	{
		data = new Data();
		data.Items = new SketchItem[Data.DefaultCapacity];
	}

	public SketchItemList(int capacity)
	{
		if (capacity < 0)
		{
			throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");
		}
		data = new Data();
		// A capacity of 0 gives a zero-length array, and the first Add then grows it to
		// DefaultCapacity.
		data.Items = new SketchItem[capacity];
	}

	public SketchItemList(SketchItemList collection)
	{
		if (collection == null)
		{
			throw new BaseArgumentNullException("collection");
		}
		// The array is sized to exactly the source count. The new list starts with IsUnique false,
		// so the source's flag is not carried over.
		data = new Data();
		data.Items = new SketchItem[collection.Count];
		AddRange(collection.data.Items, collection.Count);
	}

	public SketchItemList(SketchItem[] array)
	{
		if (array == null)
		{
			throw new BaseArgumentNullException("array");
		}
		data = new Data();
		data.Items = new SketchItem[array.Length];
		AddRange(array, array.Length);
	}

	public virtual int Add(SketchItem value)
	{
		// The check runs before any growth, so a rejected item leaves the list unchanged.
		if (data.IsUnique)
		{
			CheckUniqueState(value);
		}
		int count = data.Count;
		if (count == data.Items.Length)
		{
			data.EnsureCapacity(count + 1);
		}
		data.Items[count] = value;
		// The post-increment returns the old Count, which is the index the item was stored at.
		return data.Count++;
	}

	int IList.Add(object value)
	{
		return Add((SketchItem)value);
	}

	public virtual void AddRange(SketchItemList collection)
	{
		if (collection == null)
		{
			throw new BaseArgumentNullException("collection");
		}
		AddRange(collection.data.Items, collection.Count);
	}

	public virtual void AddRange(SketchItem[] array)
	{
		if (array == null)
		{
			throw new BaseArgumentNullException("array");
		}
		AddRange(array, array.Length);
	}

	/// <summary>
	/// Takes a count instead of using the array length, so another list's backing array can be
	/// passed with only its used prefix copied. Capacity grows once for the whole range.
	/// </summary>
	private void AddRange(SketchItem[] array, int count)
	{
		if (count == 0)
		{
			return;
		}
		if (data.IsUnique)
		{
			// This checks only the first count elements of the array, and it only compares
			// against items already in the list. Duplicates inside the incoming range itself are
			// not detected.
			for (int i = 0; i < count; i++)
			{
				CheckUniqueState(array[i]);
			}
		}
		if (data.Count + count > data.Items.Length)
		{
			data.EnsureCapacity(data.Count + count);
		}
		Array.Copy(array, 0, data.Items, data.Count, count);
		data.Count += count;
	}

	/// <summary>
	/// Walks from the last item down to index 1. IndexOf returns the first match, so a result below
	/// the current index means an earlier slot holds the same reference. Index 0 has nothing before
	/// it, so it is skipped. This overload throws InvalidOperationException, while the per-value
	/// overloads throw BaseNotSupportedException.
	/// </summary>
	private void CheckUniqueState()
	{
		SketchItem[] items = data.Items;
		for (int index = data.Count - 1; index > 0; index--)
		{
			if (IndexOf(items[index]) < index)
			{
				throw new InvalidOperationException("Collection cannot contain duplicate elements.");
			}
		}
	}

	private void CheckUniqueState(SketchItem value)
	{
		if (IndexOf(value) >= 0)
		{
			throw new BaseNotSupportedException("Unique collections cannot contain duplicate elements.");
		}
	}

	private void CheckUniqueState(SketchItem value, int ignoreIndex)
	{
		int existingIndex = IndexOf(value);
		if (existingIndex >= 0 && existingIndex != ignoreIndex)
		{
			throw new BaseNotSupportedException("Unique collections cannot contain duplicate elements.");
		}
	}

	public int BinarySearch(SketchItem value, IComparer comparer)
	{
		// The result is only meaningful when the used range is sorted by the same comparer. Like
		// Array.BinarySearch, it returns the bitwise complement of the insertion point when the
		// value is absent.
		return Array.BinarySearch(data.Items, 0, data.Count, value, comparer);
	}

	public int BinarySearch(int index, int count, SketchItem value, IComparer comparer)
	{
		if (index < 0)
		{
			throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
		}
		if (count < 0)
		{
			throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
		}
		if (index + count > data.Count)
		{
			throw new BaseArgumentException("Arguments denote invalid range of elements.");
		}
		return Array.BinarySearch(data.Items, index, count, value, comparer);
	}

	public virtual void Clear()
	{
		// Nulls only the used slots and keeps the current capacity.
		if (data.Count != 0)
		{
			Array.Clear(data.Items, 0, data.Count);
			data.Count = 0;
		}
	}

	public virtual object Clone()
	{
		// The new array holds the same item references and the same uniqueness flag; the items
		// themselves are not cloned.
		SketchItemList sketchItemList = new SketchItemList(data.Count);
		Array.Copy(data.Items, 0, sketchItemList.data.Items, 0, data.Count);
		sketchItemList.data.Count = data.Count;
		sketchItemList.data.IsUnique = data.IsUnique;
		return sketchItemList;
	}

	public bool Contains(SketchItem value)
	{
		return IndexOf(value) >= 0;
	}

	bool IList.Contains(object value)
	{
		return Contains((SketchItem)value);
	}

	public SketchItemList Copy()
	{
		// Returns a new list holding the same items and uniqueness flag.
		SketchItemList sketchItemList = new SketchItemList(data.Count);
		Array.Copy(data.Items, 0, sketchItemList.data.Items, 0, data.Count);
		sketchItemList.data.Count = data.Count;
		sketchItemList.data.IsUnique = data.IsUnique;
		return sketchItemList;
	}

	public void CopyTo(SketchItem[] array)
	{
		((ICollection)this).CopyTo(array, 0);
	}

	public void CopyTo(SketchItem[] array, int arrayIndex)
	{
		((ICollection)this).CopyTo(array, arrayIndex);
	}

	void ICollection.CopyTo(Array array, int arrayIndex)
	{
		// Both typed CopyTo overloads come here, so every copy passes through CheckTargetArray.
		data.CheckTargetArray(array, arrayIndex);
		Array.Copy(data.Items, 0, array, arrayIndex, data.Count);
	}

	public ISketchItemEnumerator GetEnumerator()
	{
		return new SketchItemEnumerator(data);
	}

	IEnumerator IEnumerable.GetEnumerator()
	{
		return (IEnumerator)GetEnumerator();
	}

	/// <summary>
	/// Matches by reference, so two distinct SketchItem objects with equal contents can both sit in
	/// a unique list. A null value has its own loop, which finds the first null slot.
	/// </summary>
	public int IndexOf(SketchItem value)
	{
		int count = data.Count;
		SketchItem[] items = data.Items;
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
		for (int j = 0; j < count; j++)
		{
			if ((object)value == items[j])
			{
				return j;
			}
		}
		return -1;
	}

	int IList.IndexOf(object value)
	{
		return IndexOf((SketchItem)value);
	}

	public virtual void Insert(int index, SketchItem value)
	{
		int count = data.Count;
		if (index < 0)
		{
			throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
		}
		// index may equal Count, which appends to the end.
		if (index > count)
		{
			throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");
		}
		if (data.IsUnique)
		{
			CheckUniqueState(value);
		}
		if (count == data.Items.Length)
		{
			data.EnsureCapacity(count + 1);
		}
		if (index < count)
		{
			// Shifts the tail one slot right before the write. Example: Count 4 and index 1 moves
			// slots 1..3 to 2..4.
			Array.Copy(data.Items, index, data.Items, index + 1, count - index);
		}
		data.Items[index] = value;
		data.Count++;
	}

	void IList.Insert(int index, object value)
	{
		Insert(index, (SketchItem)value);
	}

	public static SketchItemList ReadOnly(SketchItemList collection)
	{
		if (collection == null)
		{
			throw new BaseArgumentNullException("collection");
		}
		// Returns a view over the same storage, not a copy.
		return new FixedSketchItemList(collection.data);
	}

	public void Remove(SketchItem value)
	{
		int index = IndexOf(value);
		if (index >= 0)
		{
			RemoveAt(index);
		}
	}

	void IList.Remove(object value)
	{
		Remove((SketchItem)value);
	}

	public virtual void RemoveAt(int index)
	{
		if (index < 0)
		{
			throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
		}
		if (index >= data.Count)
		{
			throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");
		}
		// Count drops first, so count becomes the index of the old last item. The tail after index
		// shifts left, and the now-unused last slot is nulled to release its reference. Example:
		// Count 5 and index 1 copies slots 2..4 to 1..3, then nulls slot 4.
		data.Count--;
		int count = data.Count;
		SketchItem[] items = data.Items;
		if (index < count)
		{
			Array.Copy(items, index + 1, items, index, count - index);
		}
		items[count] = null;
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
		if (index + count > data.Count)
		{
			throw new BaseArgumentException("Arguments denote invalid range of elements.");
		}
		// Example: Count 10, index 2 and count 3 set Count to 7, move slots 5..9 to 2..6 and clear
		// slots 7..9.
		if (count != 0)
		{
			data.Count -= count;
			if (index < data.Count)
			{
				Array.Copy(data.Items, index + count, data.Items, index, data.Count - index);
			}
			Array.Clear(data.Items, data.Count, count);
		}
	}

	public virtual void Reverse()
	{
		if (data.Count > 1)
		{
			Array.Reverse(data.Items, 0, data.Count);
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
		if (index + count > data.Count)
		{
			throw new BaseArgumentException("Arguments denote invalid range of elements.");
		}
		if (count > 1 && data.Count > 1)
		{
			Array.Reverse(data.Items, index, count);
		}
	}

	public virtual void Sort()
	{
		if (data.Count > 1)
		{
			// Without a comparer, Array.Sort relies on each item's IComparable implementation.
			Array.Sort(data.Items, 0, data.Count);
		}
	}

	public virtual void Sort(IComparer comparer)
	{
		if (data.Count > 1)
		{
			Array.Sort(data.Items, 0, data.Count, comparer);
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
		if (index + count > data.Count)
		{
			throw new BaseArgumentException("Arguments denote invalid range of elements.");
		}
		if (count > 1 && data.Count > 1)
		{
			Array.Sort(data.Items, index, count, comparer);
		}
	}

	public SketchItem[] ToArray()
	{
		SketchItem[] array = new SketchItem[data.Count];
		Array.Copy(data.Items, array, data.Count);
		return array;
	}

	public virtual void TrimToSize()
	{
		// Shrinks capacity to Count. Through SetCapacity's zero case, an empty list ends with
		// DefaultCapacity slots unless its array was already empty.
		data.SetCapacity(data.Count);
	}
}
