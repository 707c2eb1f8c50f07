using System;
using System.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Collections
{
    /// <summary>
    /// Growable list of apartments kept in a shared Data object, so read-only views see later changes to
    /// the list they wrap.
    /// </summary>
    [Serializable]
    public class ApartmentList : IApartmentList, IApartmentCollection, IList, ICollection, IEnumerable, ICloneable
    {	
		#region Constructor

		[NineRays.Obfuscator.NotObfuscate]
		private readonly Data _data;
		/// <summary>
		/// Wraps existing storage without copying; read-only views use this to share state with
		/// their source.
		/// </summary>
		private ApartmentList(Data b) { _data = b; }

		public ApartmentList()
		{
			_data = new Data();
			_data.Items = new Model.BApartment[Data.DefaultCapacity];
		}

		public ApartmentList(int capacity)
		{
			if(capacity < 0) { throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative."); }
			_data = new Data();
			_data.Items = new Model.BApartment[capacity];
		}

		public ApartmentList( ApartmentList collection )
		{
			if (collection == null) { throw new BaseArgumentNullException("collection"); }
			_data = new Data();
			_data.Items = new Model.BApartment[collection.Count];
			// Copies only the first Count slots, since the source buffer may have unused capacity
			// beyond them.
			AddRange(collection._data.Items, collection.Count);
		}
		
		public ApartmentList( Model.BApartment[] array )
		{
			if (array == null) { throw new BaseArgumentNullException("array"); }
			_data = new Data();
			_data.Items = new Model.BApartment[array.Length];
			AddRange(array, array.Length);
		}

		#endregion Constructor


		#region Properties

		public virtual int Capacity
		{
			get{ return _data.Items.Length; }
			set
			{
				if(value < _data.Count) { throw new BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count."); }
				_data.SetCapacity(value);
			}
		}

		public int Count
		{
			get{ return _data.Count; }
		}
		
		public virtual bool IsFixedSize
		{
			get{ return false; }
		}
		
		public virtual bool IsReadOnly
		{
			get{ return false; }
		}
		
		public bool IsSynchronized
		{
			get{ return false; }
		}

		public virtual bool IsUnique
		{
			get{ return _data.IsUnique; }
			set
			{
				// Setting the current value again does nothing and skips the duplicate scan.
				if (value == _data.IsUnique) { return; }

				// Existing entries are checked before the flag is set, so a failed check leaves
				// the list non-unique.
				if (value) { EnsureUnique(); }
				_data.IsUnique = value;
			}
		}
		
		public virtual Model.BApartment this[int index]
		{
			get
			{
				if(index < 0) { throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative."); }
				if (index >= _data.Count) { throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count."); }

				return _data.Items[index];
			}
			set
			{
				if(index < 0) { throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative."); }
				if (index >= _data.Count) { throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count."); }
				// The slot being replaced is allowed to match, so assigning an apartment to its own
				// index does not count as a duplicate.
				if (_data.IsUnique) { EnsureUnique(value, index); }

				_data.Items[index] = value;
				
			}
		}

		object IList.this[int index]
		{
			get{ return this[index]; }
			set{ this[index] = (Model.BApartment)value; }
		}
		
		public object SyncRoot
		{
			// Returns the shared Data, so a list and its read-only views lock on the same object.
			get{ return _data; }
		}

		#endregion Properties


		#region Proposed

		public virtual int Add(Model.BApartment value)
		{
			if (_data.IsUnique) { EnsureUnique(value); }

			int incount = _data.Count;
			
			if( incount == _data.Items.Length) 
			{ 
				// Grows to double the buffer, or to 16 when it is empty; for example 16 slots
				// become 32.
				_data.EnsureCapacity(incount + 1); 
			}
			
			_data.Items[incount] = value;
			
			// Returns the index the value was stored at, then raises Count by one.
			return _data.Count++;
		}
		
		int IList.Add(object value)
		{
			return this.Add((Model.BApartment)value);
		}

        public virtual void AddRange(ApartmentList collection)
        {
            if (collection == null) { throw new BaseArgumentNullException("collection"); }

            AddRange(collection._data.Items, collection.Count);
        }

        public virtual void AddRange(Model.BApartment[] array)
        {
            if (array == null) { throw new BaseArgumentNullException("array"); }

            AddRange(array, array.Length);
        }
		
		public int BinarySearch(Model.BApartment value, IComparer comparer)
		{
			// Searches only the used slots; the result is meaningful only if that range is sorted
			// by the same comparer.
			return Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
		}

		public int BinarySearch(int index, int count, Model.BApartment value, IComparer comparer)
		{
			if(index < 0) { throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative."); }
			if(count < 0) { throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative."); }
			if (index + count > _data.Count) { throw new ArgumentException("Arguments denote invalid range of elements."); }

            return Array.BinarySearch(_data.Items, index, count, value, comparer);
		}

		public virtual void Clear()
		{
			if (_data.Count == 0) { return; }

			// Nulls the used slots so the list no longer keeps those apartments alive; capacity stays
			// the same.
			Array.Clear(_data.Items, 0, _data.Count);
			_data.Count = 0;
		}
		
		public virtual object Clone()
		{
			// The clone shares the an apartment objects with this list; only the array is new.
			ApartmentList cl = new ApartmentList(_data.Count);

			Array.Copy(_data.Items, 0, cl._data.Items, 0, _data.Count);
			cl._data.Count = _data.Count;
			cl._data.IsUnique = _data.IsUnique;

			return cl;
		}

		public bool Contains(Model.BApartment value)
		{
			return (IndexOf(value) >= 0);
		}

		bool IList.Contains(object value)
		{
			return this.Contains((Model.BApartment)value);
		}
		
		public ApartmentList Copy()
		{
			int inCount = _data.Count;
			ApartmentList cl = new ApartmentList(inCount);
			Model.BApartment[] items = _data.Items;
			Model.BApartment[] itemsCopy = cl._data.Items;
			for(int i = 0; i < inCount; i++) 
			{ 
				// Each non-null entry is cloned through BaseObject; null slots stay null. The copy
				// keeps IsUnique false whatever this list has.
				if(items[i] != null) { itemsCopy[i] = (Model.BApartment)((Torvolio.CyCore.BaseObject)items[i]).Clone(); }
			}
			cl._data.Count = inCount;

			return cl;
		}

		public void CopyTo(Model.BApartment[] array)
		{
			((ICollection)this).CopyTo(array, 0);
		}

		public void CopyTo(Model.BApartment[] array, int arrayIndex)
		{
			((ICollection)this).CopyTo(array, arrayIndex);
		}

		void ICollection.CopyTo(Array array, int arrayIndex)
		{
			// Validation comes first so a bad target throws before any element is copied.
			_data.CheckTargetArray(array, arrayIndex);

			Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
		}

		public IApartmentEnumerator GetEnumerator()
		{
			// The enumerator watches Count, so only adds and removes invalidate it; setting an
			// item, sorting or reversing does not.
			return new Enumerator(_data);
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return (IEnumerator)this.GetEnumerator();
		}

		public int IndexOf(Model.BApartment value)
		{
			int inCount = _data.Count;
			Model.BApartment[] items = _data.Items;
			// Null gets its own pass because the second loop compares by reference and would never
			// match it.
			if(value == null)
			{
				for (int i = 0; i < inCount; i++) 
				{ 
				if(items[i] == null) { return i; }
				}
				return -1;
			}
            for (int i = 0; i < inCount; i++)
            {
                // Matches by reference identity, not Equals, so two equal but distinct apartments are
                // both found and both allowed in a unique list.
                if (ReferenceEquals(value, items[i])) { return i; }
            }
			return -1;
		}

		int IList.IndexOf(object value)
		{
			return this.IndexOf((Model.BApartment)value);
		}

		public virtual void Insert(int index, Model.BApartment value)
		{
			int inCount = _data.Count;

			if(index < 0) { throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative."); }
			// Index may equal Count, which appends.
			if (index > inCount) { throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count."); }
			if (_data.IsUnique) { EnsureUnique(value); }

			if(inCount == _data.Items.Length) 
			{ 
				_data.EnsureCapacity(inCount + 1); 
			}
			if(index < inCount) 
			{ 
				// Shifts the tail right by one to open the slot; for index 1 with Count 4, items 1
				// to 3 move to 2 to 4.
				Array.Copy(_data.Items, index, _data.Items, index + 1, (inCount - index)); 
			}
			_data.Items[index] = value;
			_data.Count++;
		}

		void IList.Insert(int index, object value)
		{
			this.Insert(index, (Model.BApartment)value);
		}

		public static ApartmentList ReadOnly(ApartmentList collection)
		{
			if(collection == null) { throw new BaseArgumentNullException("collection"); }

			// The view shares this list's Data, so later changes to the source show through it.
			return new ReadOnlyApartmentList(collection._data);
		}

		public void Remove(Model.BApartment value)
		{
			int index = IndexOf(value);
			if (index >= 0) { RemoveAt(index); }
		}

		void IList.Remove(object value)
		{
			this.Remove((Model.BApartment)value);
		}

		public virtual void RemoveAt(int index)
		{
			if(index < 0) { throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative."); }
			if (index >= _data.Count) { throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count."); }

			Data d = _data;
			int count;
			Model.BApartment[] items = _data.Items;

			// Count drops first, so count is now the index of the old last slot, which is cleared
			// after the shift.
			count = --d.Count;
			if(index < count) 
			{ 
				Array.Copy(items, index + 1, items, index, count - index); 
			}
			items[count] = default(Model.BApartment);
		}

		public virtual void RemoveRange(int index, int count)
		{
			if(index < 0) { throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative."); }
			if(count < 0) { throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative."); }
			if (index + count > _data.Count) { throw new ArgumentException("Arguments denote invalid range of elements."); }
			if (count == 0) { return; }

			// Lowers Count first; for Count 10, index 2, count 3 the new Count is 7 and items 5 to
			// 9 move down to 2 to 6.
			_data.Count -= count;
			if(index < _data.Count) 
			{ 
				Array.Copy(_data.Items, index + count, _data.Items, index, _data.Count - index); 
			}
			// Clears the now-vacant tail so removed apartments are not kept referenced.
			Array.Clear(_data.Items, _data.Count, count);
		}
		
		public virtual void Reverse()
		{
			if(_data.Count > 1) 
			{ 
				Array.Reverse(_data.Items, 0, _data.Count); 
			}
		}
		
		public virtual void Reverse(int index, int count)
		{
			if(index < 0) { throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative."); }
			if(count < 0) { throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative."); }
			if (index + count > _data.Count) { throw new ArgumentException("Arguments denote invalid range of elements."); }

			if(count > 1 && _data.Count > 1) 
			{ 
				Array.Reverse(_data.Items, index, count); 
			}
		}
		
		public virtual void Sort()
		{
			if(_data.Count > 1) 
			{ 
                // Uses the default comparer; apartments that are not comparable make the sort throw.
                Array.Sort<Model.BApartment>(_data.Items, 0, _data.Count);
			}
		}
		
		public virtual void Sort(IComparer comparer)
		{
			if(_data.Count > 1) 
			{ 
				Array.Sort(_data.Items, 0, _data.Count, comparer);
			}
		}
		
		public virtual void Sort(int index, int count, IComparer comparer)
		{
			if(index < 0) { throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative."); }
			if(count < 0) { throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative."); }
			if (index + count > _data.Count) { throw new ArgumentException("Arguments denote invalid range of elements."); }

			if(count > 1 && _data.Count > 1) 
			{ 
				Array.Sort(_data.Items, index, count, comparer); 
			}
		}
		
		public Model.BApartment[] ToArray()
		{
			Model.BApartment[] items2 = new Model.BApartment[_data.Count];
			Array.Copy(_data.Items, items2, _data.Count);
			return items2;
		}

		public virtual void TrimToSize()
		{
			// Capacity 0 is turned into a fresh 16-slot buffer by SetCapacity, so trimming an
			// empty list does not give an empty array.
			_data.SetCapacity(_data.Count);
		}
		
		public override string ToString()
		{
			string value;

			if (this.Count == 1)
			{
				// A single item is shown by its own ToString; other counts show only the number.
				value = String.Concat(this.GetType().Name, " (", this.Count.ToString(), " item: ", this[0], ")");
			}
			else
			{
				value = String.Concat(this.GetType().Name, " (", this.Count.ToString(), " items)");
			}
			
			return value;
		}

		#endregion Proposed

		#region Private Methods

		private void AddRange(Model.BApartment[] itarray, int count)
		{
			if (count == 0) { return; }

			if (_data.IsUnique)
			{
				// Checks the first count slots against entries already present and against the
				// apartments before them in the incoming range.
				for (int i = 0; i < count; i++)
				{
					EnsureUnique(itarray[i]);
					for (int j = 0; j < i; j++)
					{
						if (ReferenceEquals(itarray[j], itarray[i])) { throw new NotSupportedException("Unique collections cannot contain duplicate elements."); }
					}
				}
			}

			// Grows before copying so the copy never writes past the buffer.
			if (_data.Count + count > _data.Items.Length)
			{ 
				_data.EnsureCapacity(_data.Count + count); 
			}

			Array.Copy(itarray, 0, _data.Items, _data.Count, count);
			_data.Count += count;
		}

		private void EnsureUnique()
		{
			Model.BApartment[] items = _data.Items;
			// Each item is checked against earlier ones; an IndexOf result below i means an equal
			// reference sits before it.
			for (int i = _data.Count - 1; i > 0; i--)
			{
				if (IndexOf(items[i]) < i) 
				{ 
				    throw new InvalidOperationException("Collection cannot contain duplicate elements."); 
				}
			}
		}	

		private void EnsureUnique(Model.BApartment value)
		{
			if (IndexOf(value) >= 0)
			{ 
				throw new NotSupportedException("Unique collections cannot contain duplicate elements."); 
			}
		}

		private void EnsureUnique(Model.BApartment value, int index)
		{
			int existing = IndexOf(value);
            if (existing >= 0 && index != existing)
			{ 
				throw new NotSupportedException("Unique collections cannot contain duplicate elements."); 
			} 
		}

		#endregion Private Methods


		#region Utility Data Structures

		[Serializable, NineRays.Obfuscator.NotObfuscate]
		private sealed class Data
		{
			[NineRays.Obfuscator.NotObfuscate] public const int DefaultCapacity = 16;

			[NineRays.Obfuscator.NotObfuscate] public Model.BApartment[] Items;
			[NineRays.Obfuscator.NotObfuscate] public int Count;
			[NineRays.Obfuscator.NotObfuscate] public bool IsUnique;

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
				
				// An empty copy to index 0 is accepted even when the target array has no elements.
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
				
				if (Count > array.Length - arrayIndex)
				{
					throw new ArgumentException("Argument section must be large enough for collection.", "array");
				}
			}

			public void EnsureCapacity(int minimum)
			{
				// Doubles the buffer, and takes minimum instead when doubling is too small; for
				// example 16 slots and a minimum of 40 give 40.
				int capacity = (Items.Length == 0 ) ? DefaultCapacity : (Items.Length * 2);
				if(capacity < minimum) { capacity = minimum; }
				SetCapacity(capacity);
			}
			
			public void SetCapacity(int capacity)
			{
				if (capacity == Items.Length) { return; }
				// A requested capacity of 0 gives a 16-slot buffer instead; Count must already be
				// 0 for this path.
				if(capacity == 0) { Items = new Model.BApartment[DefaultCapacity]; return; }

				Model.BApartment[] incomeArray = new Model.BApartment[capacity];
				// Only the first Count slots are carried over.
				Array.Copy(Items, incomeArray, Count);
				Items = incomeArray;
			}
		}

		[Serializable]
		private sealed class Enumerator : IApartmentEnumerator, IEnumerator
		{
			private readonly Data _list;
			private int _index;
			private int _version;

			internal Enumerator(Data incomeData)
			{
				_list = incomeData;
				// Count doubles as the version, so a remove followed by an add leaves it unchanged
				// and goes undetected.
				_version = incomeData.Count;
				_index = -1;
			}

			public Model.BApartment Current
			{
				get
				{
					if(_index < 0 || _index >= _list.Count)
					{
						throw new InvalidOperationException("Enumerator is not on a collection element.");
					}

					return _list.Items[_index];
				}
			}
			
			object IEnumerator.Current
			{
				get{ return this.Current; }
			}

			public bool MoveNext()
			{
				if(_version != _list.Count) { throw new InvalidOperationException("Enumerator invalidated by modification to collection."); }

				// Stops at the Count seen when enumeration began.
				return (++_index < _version);
			}
			
			public void Reset()
			{
				// Reset takes the current Count, so an enumerator can be reused after the list
				// changes.
				_version = _list.Count;
				_index = -1;
			}
		}

		private sealed class ReadOnlyApartmentList : ApartmentList
		{
			public ReadOnlyApartmentList(Data incomeData)
				 : base(incomeData) { }

			public override int Capacity
			{
				get{ return base.Capacity; }
				set
				{
					throw new NotSupportedException("Read-only collections cannot be modified.");
				}
			}
			
			public override bool IsFixedSize
			{
				get{ return true; }
			}
			
			public override bool IsReadOnly
			{
				get{ return true; }
			}

			public override bool IsUnique
			{
				get{ return base.IsUnique; }
				set
				{
					throw new NotSupportedException("Read-only collections cannot be modified.");
				}
			}
			
			public override Model.BApartment this[int index]
			{
				get{ return base[index]; }
				set
				{
					throw new NotSupportedException("Read-only collections cannot be modified.");
				}
			}

			public override int Add(Model.BApartment value)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void AddRange(ApartmentList collection)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override void AddRange(Model.BApartment[] array)
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}
			
			public override void Clear()
			{
				throw new NotSupportedException("Read-only collections cannot be modified.");
			}

			public override object Clone()
			{
                // The clone is a read-only view over its own copy of the array, not over this
                // view's source.
                return new ApartmentList.ReadOnlyApartmentList(((ApartmentList)base.Clone())._data);
			}

			public override void Insert(int index, Model.BApartment value)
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

        #endregion Utility Data Structures
    }
}
