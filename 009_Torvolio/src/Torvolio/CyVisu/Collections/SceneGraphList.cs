/*
 * Keeps scene graph references in a growable array list that also serves the non-generic IList,
 * ICollection and IEnumerable interfaces, and can be set to reject duplicate references. All state
 * sits in one nested Data object holding the backing array, the live count and the uniqueness
 * flag. The list, its enumerators and any read-only wrapper made by ReadOnly share that object, so
 * changes made through the list are seen through all of them. Mutators check their arguments first
 * and, when uniqueness is on, check for duplicates before touching the array; they then grow it
 * through EnsureCapacity and shift elements with Array.Copy. Searching, removal and uniqueness all
 * compare by reference identity, as IndexOf does.
 */
namespace Torvolio.CyVisu.Collections
{
	using System.Collections;

	using Torvolio.CyVisu.Public;
	using Torvolio.PrilaZo;

	[System.Serializable()]
	public class SceneGraphList : ISceneGraphList, ISceneGraphCollection,
		System.Collections.IList, System.Collections.ICollection,
		System.Collections.IEnumerable, System.ICloneable
	{
	#region Private
		/// <summary>
		/// Shared state holder that is assigned only in the constructors; read-only wrappers made
		/// by ReadOnly hold the same instance.
		/// </summary>
		[NineRays.Obfuscator.NotObfuscateAttribute()]
		private readonly Data _data;

		/// <summary>
		/// Holds the backing array, the number of valid leading slots and the uniqueness flag;
		/// Clear, RemoveAt and RemoveRange null the slots they vacate, so slots from Count up to
		/// Items.Length are left null.
		/// </summary>
		[System.Serializable()]
		[NineRays.Obfuscator.NotObfuscateAttribute()]
		private sealed class Data
		{
			/// <summary>
			/// Default capacity of a collection
			/// </summary>
			[NineRays.Obfuscator.NotObfuscateAttribute()]
			public const int DefaultCapacity = 16;

			/// <summary>
			/// Items container
			/// </summary>
			[NineRays.Obfuscator.NotObfuscateAttribute()]
			public Torvolio.CyVisu.Public.ISceneGraph[] Items;

			/// <summary>
			/// Count of valid items
			/// </summary>
			[NineRays.Obfuscator.NotObfuscateAttribute()]
			public int Count;

			/// <summary>
			/// Flag indicating whether collection 
			/// is unique
			/// </summary>
			[NineRays.Obfuscator.NotObfuscateAttribute()]
			public bool IsUnique;

			/// <summary>
			/// Check type, rank, bounds, and other information 
			/// on a target array parameter.
			/// </summary>
			/// <param name="array"></param>
			/// <param name="arrayIndex"></param>
			public void CheckTargetArray(
				System.Array array,
				int arrayIndex)
			{
				// Checks run in a set order: null, rank, the empty-copy shortcut, then index range
				// and room. For example, with Count 3, an array of length 5 and arrayIndex 3, only
				// 2 slots remain, so the last check throws.
				if( array == null)
				{
					throw new BaseArgumentNullException(
						"array");
				}

				if( array.Rank > 1)
				{
					throw new System.ArgumentException(
						"Argument cannot be multidimensional.",
						"array");
				}

				// Returns before the index checks, so an empty list copies to index 0 of any
				// single-dimension array, even a zero-length one, where the check below would
				// throw because 0 >= 0.
				if( arrayIndex == 0 &&
					this.Count == 0)
				{
					// The special case where empty
					// collection is copied to
					// empty array at zero index
					return;
				}

				if( arrayIndex < 0)
				{
					throw new BaseArgumentOutOfRangeException(
						"arrayIndex",
						arrayIndex,
						"Argument cannot be negative.");
				}
				if( arrayIndex >= array.Length)
				{
					throw new System.ArgumentException(
						"Argument must be less than array length.",
						"arrayIndex");
				}
				if( this.Count > (array.Length - arrayIndex) )
				{
					throw new System.ArgumentException(
						"Argument section must be large enough for collection.",
						"array");
				}
			}

			/// <summary>
			/// Ensure capacity in a container.
			/// </summary>
			/// <param name="minimum"></param>
			public void EnsureCapacity(int minimum)
			{
				// Grows by doubling and starts at DefaultCapacity from an empty array, but never
				// goes below the requested minimum: length 16 with minimum 17 gives 32, and length
				// 0 with minimum 40 gives 40.
				int capacity =
					( this.Items.Length == 0 ?
					  DefaultCapacity :
					  this.Items.Length * 2);

				if( capacity < minimum)
				{
					capacity = minimum;
				}

				this.SetCapacity( capacity);
			}

			/// <summary>
			/// Set new capacity of the container.
			/// </summary>
			/// <param name="capacity"></param>
			public void SetCapacity(int capacity)
			{
				if( capacity == this.Items.Length)
				{
					// No change to current capacity
					return;
				}

				// A request for zero still allocates DefaultCapacity slots, so TrimToSize on an
				// empty list leaves 16 slots rather than an empty array. No items need copying
				// here, because callers ask for zero only when Count is zero.
				if( capacity == 0)
				{
					this.Items = new ISceneGraph[ DefaultCapacity];
					return;
				}

				// Reallocation is required
				ISceneGraph[] newcoll = new ISceneGraph[ capacity];
				// Copies only the first Count slots; every caller keeps the capacity at or above
				// Count, so no live item is lost.
				System.Array.Copy( this.Items, newcoll, this.Count);
				this.Items = newcoll;
			}
		}

		/// <summary>
		/// Walks the shared Data directly rather than a snapshot, and uses the item count taken at
		/// creation or Reset as its change marker.
		/// </summary>
		[System.Serializable()]
		private sealed class SceneGraphListEnumerator : ISceneGraphEnumerator,
			System.Collections.IEnumerator
		{
			private readonly Data _data;
			private int _version;
			private int _index;

			#region Constructors
			internal SceneGraphListEnumerator( Data data)
			{
				this._data = data;
				// _version stores the count, not a modification counter; MoveNext throws when the
				// live count differs from it.
				this._version = data.Count;
				this._index = -1;
			}
			#endregion

			#region Implementing IEnumerator
			public bool MoveNext()
			{
				if( _version != this._data.Count)
				{
					throw new System.InvalidOperationException(
						"Enumerator invalidated by modification to collection.");
				}

				// Pre-increments, so the first call moves from -1 to 0; with three items it
				// returns true three times and then false.
				return ( ++_index < _version);
			}

			public Torvolio.CyVisu.Public.ISceneGraph Current
			{
				get
				{
					// Checks against the live count, so reading before the first MoveNext, or
					// after it has returned false, throws.
					if( _index < 0 ||
						_index >= this._data.Count)
					{
						throw new System.InvalidOperationException(
							"Enumerator is not on a collection element.");
					}

					return _data.Items[ _index];
				}
			}

			object System.Collections.IEnumerator.Current
			{
				get { return Current; }
			}

			public void Reset()
			{
				// Takes the count again, so after Reset the enumerator accepts the list as it now
				// stands.
				_version = this._data.Count;
				_index = -1;
			}
			#endregion
		}

		/// <summary>
		/// Read-only view over another list's Data. Each mutator it overrides throws
		/// NotSupportedException, while reads go to the base class against the shared data, so
		/// later changes to the source list show through. Remove needs no override because it
		/// reaches the overridden RemoveAt when a match exists and returns quietly otherwise. The
		/// IList members reach the overridden Add, Insert and indexer.
		/// </summary>
		private sealed class ReadOnlySceneGraphList : SceneGraphList
		{
			#region Constructors
			public ReadOnlySceneGraphList( Data data) : base( data)
			{
			}
			#endregion

			#region Properties
			public override int Capacity
			{
				get
				{
					return base.Capacity;
				}
				set
				{
					throw new System.NotSupportedException(
						"Read-only collections cannot be modified.");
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
					throw new System.NotSupportedException(
						"Read-only collections cannot be modified.");
				}
			}

			public override Torvolio.CyVisu.Public.ISceneGraph this[int index]
			{
				get
				{
					return base[ index];
				}
				set
				{
					throw new System.NotSupportedException(
						"Read-only collections cannot be modified.");
				}
			}
			#endregion

			#region Methods
			public override int Add(Torvolio.CyVisu.Public.ISceneGraph value)
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void AddRange(SceneGraphList collection)
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void AddRange(Torvolio.CyVisu.Public.ISceneGraph[] array)
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Clear()
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			/// <summary>
			/// Clones through the base class into a separate copy of the data and wraps that copy,
			/// so the clone is read-only but no longer follows the source list.
			/// </summary>
			public override object Clone()
			{
				return new ReadOnlySceneGraphList(
					((SceneGraphList)base.Clone())._data);
			}

			public override void Insert(int index, Torvolio.CyVisu.Public.ISceneGraph value)
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void RemoveAt(int index)
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void RemoveRange(int index, int count)
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Reverse()
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Reverse(int index, int count)
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Sort()
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Sort(System.Collections.IComparer comparer)
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void Sort(int index, int count, System.Collections.IComparer comparer)
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}

			public override void TrimToSize()
			{
				throw new System.NotSupportedException(
					"Read-only collections cannot be modified.");
			}
			#endregion
		}

		#region Constructors
		/// <summary>
		/// Lets ReadOnlySceneGraphList attach to existing Data instead of allocating new storage.
		/// </summary>
		private SceneGraphList(Data data)
		{
			this._data = data;
		}
		#endregion
	#endregion Private
	#region Constructors

	/// <summary>
	/// Starts with DefaultCapacity (16) empty slots and uniqueness off.
	/// </summary>
	public SceneGraphList() : base()
	{
		this._data = new Data();
		this._data.Items = new Torvolio.CyVisu.Public.ISceneGraph[ Data.DefaultCapacity];
	}

	/// <summary>
	/// A capacity of 0 gives a zero-length array; the first Add then grows it to DefaultCapacity
	/// through EnsureCapacity.
	/// </summary>
	public SceneGraphList(int capacity) : base()
	{
		if( capacity < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"capacity",
				capacity,
				"Argument cannot be negative.");
		}

		this._data = new Data();
		this._data.Items = new Torvolio.CyVisu.Public.ISceneGraph[ capacity];
	}

	/// <summary>
	/// Sizes the array to exactly the source's Count and copies its references. The uniqueness flag
	/// is not carried over, so the new list starts with uniqueness off.
	/// </summary>
	public SceneGraphList(SceneGraphList collection) : base()
	{
		if( collection == null)
		{
			throw new BaseArgumentNullException( "collection");
		}

		this._data = new Data();
		this._data.Items = new Torvolio.CyVisu.Public.ISceneGraph[ collection.Count];
		AddRangeInternal(
			collection._data.Items,
			collection.Count);
	}

	/// <summary>
	/// Copies the array's references, nulls included; the new list has uniqueness off, so
	/// duplicates are accepted.
	/// </summary>
	public SceneGraphList(Torvolio.CyVisu.Public.ISceneGraph[] array) : base()
	{
		if( array == null)
		{
			throw new BaseArgumentNullException( "array");
		}

		this._data = new Data();
		this._data.Items = new Torvolio.CyVisu.Public.ISceneGraph[ array.Length];
		AddRangeInternal(
			array,
			array.Length);
	}
	#endregion Constructors

	#region Properties

	public virtual int Capacity
	{
		get
		{
			return this._data.Items.Length;
		}
		set
		{
			// Rejects any value below Count; a value of 0 on an empty list still ends with 16
			// slots, because SetCapacity treats zero specially.
			if( value < this._data.Count)
			{
				throw new BaseArgumentOutOfRangeException(
					"Capacity",
					value,
					"Value cannot be less than Count.");
			}

			this._data.SetCapacity(value);
		}
	}

	public int Count
	{
		get
		{
			return this._data.Count;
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

	public virtual bool IsUnique
	{
		get
		{
			return this._data.IsUnique;
		}
		set
		{
			if( value == this._data.IsUnique)
			{
				// No change
				return;
			}

			// Only turning uniqueness on scans the existing items, and a failed scan throws before
			// the flag changes; turning it off always succeeds.
			if( value)
			{
				// Need to set unique
				// Check for duplicates
				ValidateUniqueInternal(); // Throws if failed
			}

			this._data.IsUnique = value;
		}
	}

	public virtual Torvolio.CyVisu.Public.ISceneGraph this[int index]
	{
		get
		{
			if( index < 0)
			{
				throw new BaseArgumentOutOfRangeException(
					"index",
					index,
					"SceneGraphCollection.get[]: Argument cannot be negative.");
			}
			// Bounds are checked against Count, not the array length, so spare slots beyond Count
			// cannot be reached.
			if( index >= this._data.Count)
			{
				throw new BaseArgumentOutOfRangeException(
					"index",
					index,
					"SceneGraphCollection.get[]: Argument must be less than Count.");
			}

			return this._data.Items[ index];
		}
		set
		{
			if( index < 0)
			{
				throw new BaseArgumentOutOfRangeException(
					"index",
					index,
					"SceneGraphCollection.set[]: Argument cannot be negative.");
			}
			if( index >= this._data.Count)
			{
				throw new BaseArgumentOutOfRangeException(
					"index",
					index,
					"SceneGraphCollection.set[]: Argument must be less than Count.");
			}
			// Passes the index so that storing the element already held at that position is not
			// counted as a duplicate.
			if( this._data.IsUnique)
			{
				// Need to set unique, check for duplicate
				ValidateUniqueInternal(
					value,
					index); // Throws if failed
			}

			this._data.Items[ index] = value;
		}
	}

	/// <summary>
	/// A value that is not an ISceneGraph fails the cast with InvalidCastException; null passes
	/// through.
	/// </summary>
	object System.Collections.IList.this[int index]
	{
		get
		{
			return this[ index];
		}
		set
		{
			this[ index] = (Torvolio.CyVisu.Public.ISceneGraph)value;
		}
	}

	/// <summary>
	/// Returns the shared Data object, so a list and its read-only wrappers lock on the same
	/// object; the list itself takes no locks.
	/// </summary>
	public object SyncRoot
	{
		get
		{
			return this._data;
		}
	}
	#endregion Properties

	#region Methods

	#region IList Members

	/// <summary>
	/// Checks for a duplicate before growing, so a rejected value leaves the list unchanged.
	/// </summary>
	public virtual int Add(Torvolio.CyVisu.Public.ISceneGraph value)
	{
		if( this._data.IsUnique)
		{
			// Need to set unique, check for duplicate
			ValidateUniqueInternal( value); // Throws if failed
		}

		int index = this._data.Count; // Index for added element
		// Grows only when the array is full: with 16 slots and Count 16, EnsureCapacity(17)
		// doubles the array to 32.
		if( index == this._data.Items.Length)
		{
			this._data.EnsureCapacity( index + 1);
		}

		this._data.Items[ index] = value;
		// Post-increment returns the old Count, which is the index where the value was stored.
		return this._data.Count++;
	}

	int System.Collections.IList.Add(object value)
	{
		return this.Add( (Torvolio.CyVisu.Public.ISceneGraph)value);
	}

	/// <summary>
	/// Reads the source's backing array directly and copies only its first Count references.
	/// </summary>
	public virtual void AddRange(SceneGraphList collection)
	{
		if( collection == null)
		{
			throw new BaseArgumentNullException( "collection");
		}
		AddRangeInternal(
			collection._data.Items,
			collection.Count);
	}

	public virtual void AddRange(Torvolio.CyVisu.Public.ISceneGraph[] array)
	{
		if( array == null)
		{
			throw new BaseArgumentNullException( "array");
		}
		AddRangeInternal(
			array,
			array.Length);
	}

	/// <summary>
	/// Searches [0, Count) with Array.BinarySearch. The range must already be sorted in the
	/// comparer's order, and when the value is absent the result is the bitwise complement of its
	/// insertion point.
	/// </summary>
	public int BinarySearch(
		Torvolio.CyVisu.Public.ISceneGraph value,
		System.Collections.IComparer comparer)
	{
		return System.Array.BinarySearch(
			this._data.Items,
			0,
			this._data.Count,
			value,
			comparer);
	}

	public int BinarySearch(
		int index,
		int count,
		Torvolio.CyVisu.Public.ISceneGraph value,
		System.Collections.IComparer comparer)
	{
		if( index < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"index",
				index,
				"Argument cannot be negative.");
		}
		if( count < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"count",
				count,
				"Argument cannot be negative.");
		}
		// Range check: index 2 and count 5 on a list of 6 give 7 > 6, so it throws.
		if( index + count > this._data.Count)
		{
			throw new System.ArgumentException(
				"Arguments denote invalid range of elements.");
		}

		return System.Array.BinarySearch(
			this._data.Items,
			index,
			count,
			value,
			comparer);
	}

	/// <summary>
	/// Nulls the used slots so the array stops referencing removed items; the capacity stays the
	/// same.
	/// </summary>
	public virtual void Clear()
	{
		if( this._data.Count == 0)
		{
			return;
		}

		System.Array.Clear( this._data.Items, 0, this._data.Count);
		this._data.Count = 0;
	}

	/// <summary>
	/// Shallow copy: the new list holds the same element references in an array sized to Count and
	/// keeps the uniqueness flag. It gets its own Data, so later changes to one list do not affect
	/// the other.
	/// </summary>
	public virtual object Clone()
	{
		SceneGraphList collection = new SceneGraphList(
			this._data.Count);
		System.Array.Copy(
			this._data.Items,
			0,
			collection._data.Items,
			0,
			this._data.Count);
		collection._data.Count = this._data.Count;
		collection._data.IsUnique = this._data.IsUnique;

		return collection;
	}

	public bool Contains(Torvolio.CyVisu.Public.ISceneGraph value)
	{
		return (this.IndexOf( value) >= 0);
	}

	bool System.Collections.IList.Contains(object value)
	{
		return this.Contains( (Torvolio.CyVisu.Public.ISceneGraph)value);
	}

	public void CopyTo(Torvolio.CyVisu.Public.ISceneGraph[] array)
	{
		// Simply invoke ICollection.CopyTo at index 0
		((System.Collections.ICollection)this).CopyTo( array, 0);
	}

	public void CopyTo(Torvolio.CyVisu.Public.ISceneGraph[] array, int arrayIndex)
	{
		// Simply invoke ICollection.CopyTo at specified index
		((System.Collections.ICollection)this).CopyTo( array, arrayIndex);
	}

	/// <summary>
	/// Checks the target with CheckTargetArray before copying; Array.Copy still throws if the
	/// target's element type cannot hold the items.
	/// </summary>
	void System.Collections.ICollection.CopyTo(System.Array array, int arrayIndex)
	{
		this._data.CheckTargetArray(
			array,
			arrayIndex);
		System.Array.Copy(
			this._data.Items,
			0,
			array,
			arrayIndex,
			this._data.Count);
	}

	/// <summary>
	/// The enumerator reads the list's shared Data directly; a change that alters Count makes its
	/// next MoveNext throw.
	/// </summary>
	public ISceneGraphEnumerator GetEnumerator()
	{
		// Shallow copy of the list
		return new SceneGraphListEnumerator( this._data);
	}

	System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
	{
		// Shallow copy of the list
		return (IEnumerator)this.GetEnumerator();
	}

	/// <summary>
	/// Matches by reference identity rather than Equals, and matches null against null slots.
	/// Returns the first match in [0, Count), or -1 when there is none.
	/// </summary>
	public int IndexOf(Torvolio.CyVisu.Public.ISceneGraph value)
	{
		int count = this._data.Count;
		Torvolio.CyVisu.Public.ISceneGraph[] items = this._data.Items;
		if( value == null)
		{
			for( int i = 0; i < count; i++)
			{
				if( items[i] == null)
				{
					return i;
				}
			}
			return -1;
		}

		for( int j = 0; j < count; j++)
		{
			if( (object)value == items[ j] )
			{
				return j;
			}
		}
		return -1;
	}

	int System.Collections.IList.IndexOf(object value)
	{
		return this.IndexOf( (Torvolio.CyVisu.Public.ISceneGraph)value);
	}

	public virtual void Insert(int index, Torvolio.CyVisu.Public.ISceneGraph value)
	{
		int count = this._data.Count;
		if( index < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"index",
				index,
				"Argument cannot be negative.");
		}
		// An index equal to Count is allowed and appends the value.
		if( index > count)
		{
			throw new BaseArgumentOutOfRangeException(
				"index",
				index,
				"Argument cannot exceed Count.");
		}
		if( this._data.IsUnique)
		{
			// Need to set unique, check for duplicate
			ValidateUniqueInternal( value); // Throws if failed
		}

		if( count == this._data.Items.Length)
		{
			this._data.EnsureCapacity( count + 1);
		}
		// Shifts the tail right by one, and Array.Copy handles the overlapping ranges. With Count
		// 3 and index 1, items 1..2 move to 2..3 and slot 1 takes the value.
		if( index < count)
		{
			System.Array.Copy(
				this._data.Items,
				index,
				this._data.Items,
				index + 1,
				count - index);
		}
		this._data.Items[ index] = value;
		this._data.Count++;
	}

	void System.Collections.IList.Insert(int index, object value)
	{
		this.Insert( index, (Torvolio.CyVisu.Public.ISceneGraph)value);
	}

	/// <summary>
	/// The wrapper shares the source's Data, so it reflects later changes to the source but rejects
	/// changes made through itself.
	/// </summary>
	public static SceneGraphList ReadOnly(SceneGraphList collection)
	{
		if( collection == null)
		{
			throw new BaseArgumentNullException( "collection");
		}

		return new ReadOnlySceneGraphList( collection._data);
	}

	/// <summary>
	/// Removes only the first reference-equal match and does nothing when there is none.
	/// </summary>
	public void Remove(Torvolio.CyVisu.Public.ISceneGraph value)
	{
		int index = this.IndexOf( value);
		if( index >= 0)
		{
			this.RemoveAt( index);
		}
	}

	void System.Collections.IList.Remove(object value)
	{
		this.Remove( (Torvolio.CyVisu.Public.ISceneGraph)value);
	}

	public virtual void RemoveAt(int index)
	{
		if( index < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"index",
				index,
				"Argument cannot be negative.");
		}
		if( index >= this._data.Count)
		{
			throw new BaseArgumentOutOfRangeException(
				"index",
				index,
				"Argument must be less than Count.");
		}

		// Count is decremented first so that it becomes the index of the slot to vacate. With
		// Count 4 and index 1, Count becomes 3, items 2..3 move to 1..2 and slot 3 is nulled.
		int count = --this._data.Count;
		Torvolio.CyVisu.Public.ISceneGraph[] items = this._data.Items;
		if( index < count)
		{
			System.Array.Copy(
				items,
				index + 1,
				items,
				index,
				count - index);
		}
		items[ count] = null;
	}

	public virtual void RemoveRange(int index, int count)
	{
		if( index < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"index",
				index,
				"Argument cannot be negative.");
		}
		if( count < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"count",
				count,
				"Argument cannot be negative.");
		}
		if( index + count > this._data.Count)
		{
			throw new System.ArgumentException(
				"Arguments denote invalid range of elements.");
		}

		if( count == 0)
		{
			// No changes
			return;
		}

		// Example: with Count 10, index 2 and count 3, Count becomes 7, items 5..9 move to 2..6
		// and slots 7..9 are cleared.
		this._data.Count -= count;
		if( index < this._data.Count)
		{
			System.Array.Copy(
				this._data.Items,
				index + count,
				this._data.Items,
				index,
				this._data.Count - index);
		}
		System.Array.Clear( this._data.Items, this._data.Count, count);
	}

	public virtual void Reverse()
	{
		if( this._data.Count > 1)
		{
			// Reverse container
			System.Array.Reverse(
				this._data.Items,
				0,
				this._data.Count);
		}
	}

	public virtual void Reverse(int index, int count)
	{
		if( index < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"index",
				index,
				"Argument cannot be negative.");
		}
		if( count < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"count",
				count,
				"Argument cannot be negative.");
		}
		if( index + count > this._data.Count)
		{
			throw new System.ArgumentException(
				"Arguments denote invalid range of elements.");
		}

		// Ranges of 0 or 1 items need no work.
		if( count > 1 &&
			this._data.Count > 1)
		{
			// Reverse container
			System.Array.Reverse(
				this._data.Items,
				index,
				count);
		}
	}

	/// <summary>
	/// Without a comparer, Array.Sort uses each element's IComparable, so elements that do not
	/// implement it make the sort throw InvalidOperationException. Sorting and reversing only
	/// reorder items, so uniqueness needs no recheck.
	/// </summary>
	public virtual void Sort()
	{
		if( this._data.Count > 1)
		{
			// Sort container
			System.Array.Sort(
				this._data.Items,
				0,
				this._data.Count);
		}
	}

	public virtual void Sort(System.Collections.IComparer comparer)
	{
		if( this._data.Count > 1)
		{
			// Sort container
			System.Array.Sort(
				this._data.Items,
				0,
				this._data.Count,
				comparer);
		}
	}

	public virtual void Sort(int index, int count, System.Collections.IComparer comparer)
	{
		if( index < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"index",
				index,
				"Argument cannot be negative.");
		}
		if( count < 0)
		{
			throw new BaseArgumentOutOfRangeException(
				"count",
				count,
				"Argument cannot be negative.");
		}
		if( index + count > this._data.Count)
		{
			throw new System.ArgumentException(
				"Arguments denote invalid range of elements.");
		}

		if( count > 1 &&
			this._data.Count > 1)
		{
			// Sort container
			System.Array.Sort(
				this._data.Items,
				index,
				count,
				comparer);
		}
	}

	/// <summary>
	/// Returns a new array of exactly Count references; changing that array does not affect the
	/// list.
	/// </summary>
	public Torvolio.CyVisu.Public.ISceneGraph[] ToArray()
	{
		Torvolio.CyVisu.Public.ISceneGraph[] array = new ISceneGraph[ this._data.Count];
		System.Array.Copy(
			this._data.Items,
			array,
			this._data.Count);

		return array;
	}

	/// <summary>
	/// Shrinks the array to Count, or to 16 slots when the list is empty.
	/// </summary>
	public virtual void TrimToSize()
	{
		this._data.SetCapacity(this._data.Count);
	}
	#endregion IList Members

	#region Implementation
	/// <summary>
	/// Add a numbe of elements to a container.
	/// </summary>
	/// <param name="collection"></param>
	private void AddRangeInternal(Torvolio.CyVisu.Public.ISceneGraph[] collection, int count)
	{
		// Every element is checked before anything is copied, so a duplicate leaves the list
		// unchanged. Each element is checked against the current items and against earlier
		// elements of the same source range.
		if( count == 0)
		{
			return;
		}

		if( this._data.IsUnique)
		{
			// Need to set unique, check for duplicates, also within the added range
			for( int i = 0; i < count; i++)
			{
				ValidateUniqueInternal( collection[ i]); // Throws if fails
				// Searching [0, i) of the source finds an earlier equal element; for a source {a,
				// b, a}, the check fails at i = 2.
				if( System.Array.IndexOf( collection, collection[ i], 0, i) >= 0)
				{
					throw new System.NotSupportedException(
						"Unique collections cannot contain duplicate elements.");
				}
			}
		}

		// Grows once for the whole range: Count 10 in 16 slots plus 20 new items requests 30, and
		// doubling to 32 covers it.
		if( (this._data.Count + count) > this._data.Items.Length)
		{
			this._data.EnsureCapacity(
				this._data.Count + count);
		}

		System.Array.Copy(
			collection,
			0,
			this._data.Items,
			this._data.Count,
			count);

		this._data.Count += count;
	}
	/// <summary>
	/// Validate there are no duplicate elements in a collection.
	/// </summary>
	private void ValidateUniqueInternal()
	{
		// Scans from the end. IndexOf returns the first match, so a result below i means an
		// earlier copy exists; for {a, b, a}, i = 2 finds a at 0 and throws. Unlike the
		// single-value checks, this one throws InvalidOperationException.
		Torvolio.CyVisu.Public.ISceneGraph[] items = this._data.Items;
		for( int i = this._data.Count - 1; i > 0; i--)
		{
			if( this.IndexOf(items[ i]) < i)
			{
				// Duplicate
				throw new System.InvalidOperationException(
					"Collection cannot contain duplicate elements.");
			}
		}
	}

	/// <summary>
	/// Used before Add and Insert: any existing reference-equal item rejects the value, so with
	/// uniqueness on, a second null is rejected as well.
	/// </summary>
	private void ValidateUniqueInternal(Torvolio.CyVisu.Public.ISceneGraph value)
	{
		if( this.IndexOf( value) >= 0)
		{
			// Not unique - fail
			throw new System.NotSupportedException(
				"Unique collections cannot contain duplicate elements.");
		}
	}

	/// <summary>
	/// Used by the indexer setter. A match at the index itself is the slot being overwritten and is
	/// allowed, while a match elsewhere throws: setting slot 1 to b passes if b is at 1 and fails
	/// if b is at 3.
	/// </summary>
	private void ValidateUniqueInternal(Torvolio.CyVisu.Public.ISceneGraph value, int index)
	{
		int found = this.IndexOf( value);
		if( found >= 0)
		{
			if( found != index)
			{
				// Not unique - fail
				throw new System.NotSupportedException(
					"Unique collections cannot contain duplicate elements.");
			}
		}
	}
	#endregion Implementation
	#endregion Methods
	}
}
