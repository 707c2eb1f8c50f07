using System;
using System.Collections;
using System.IO;
using System.Linq;

namespace Torvolio.PrilaZo.IO
{
	/// <summary>
	/// Represents a strongly typed list of <see cref="PathListItem"/> objects that
	/// can be accessed by index. Provides methods to search, sort, and manipulate
	/// lists.
	/// </summary>
    // The hard stuff is from 
    // http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dnentcode/html/NET_Collections.asp
    [Serializable]
	public class PathList : IPathList, IPathCollection, IList, ICollection, IEnumerable, ICloneable
	{
		#region data

	    /// <summary>
	    /// This object is here only to be serialized.
	    /// It cannot be renamed or otherwise changed.
	    /// </summary>
	    [Serializable]
        private sealed class Data
	    {
	        #region Constructor

	        public Data()
	        {
	        }

	        #endregion

	        #region public methods

	        /// <summary>
	        /// Checks the array target.
	        /// </summary>
	        /// <param name="array">The array.</param>
	        /// <param name="arrayIndex">The index of the array.</param>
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
	            // Copying an empty collection to index 0 is allowed even when the target array has
	            // length 0. Without this early return, the following check would throw for that
	            // case.
	            if (arrayIndex == 0 && Count == 0)
	            {
	                return;
	            }
	            if (arrayIndex < 0)
	            {
	                throw new BaseArgumentOutOfRangeException("arrayIndex", arrayIndex,
	                                                          "Argument cannot be negative.");
	            }
	            if (arrayIndex >= array.Length)
	            {
	                throw new ArgumentException("Argument must be less than array length.", "arrayIndex");
	            }
	            // The target must have room for all Count items after arrayIndex. With length 10
	            // and index 8, at most 2 items fit.
	            if (Count > (array.Length - arrayIndex))
	            {
	                throw new ArgumentException("Argument section must be large enough for collection.",
	                                            "array");
	            }
	        }

	        /// <summary>
	        /// Ensures the capacity.
	        /// </summary>
	        /// <param name="minimum">The minimum.</param>
	        public void EnsureCapacity(int minimum)
	        {
	            // Growth doubles the array, or starts at DefaultCapacity when the array is empty.
	            // A length of 16 grows to 32. If the caller needs 40, the requested minimum wins
	            // and the array becomes 40.
	            int capacity = (Items.Length == 0) ? DefaultCapacity : (Items.Length*2);
                if (capacity < minimum)
                {
                    capacity = minimum;
                }
	            SetCapacity(capacity);
	        }

	        /// <summary>
	        /// Sets the capacity.
	        /// </summary>
	        /// <param name="capacity">The capacity.</param>
	        public void SetCapacity(int capacity)
	        {
	            if (capacity == Items.Length)
	            {
	                return;
	            }
	            // A capacity of zero still allocates DefaultCapacity slots, so the array is never
	            // left empty. Because of this, TrimToSize on an empty list leaves 16 slots, not 0.
	            if (capacity == 0)
	            {
	                Items = new PathListItem[DefaultCapacity];
	                return;
	            }
	            var target = new PathListItem[capacity];
	            // Only the first Count slots are copied. Slots beyond Count are always null, so
	            // nothing is lost.
	            Array.Copy(Items, target, Count);
	            Items = target;
	        }

	        #endregion

	        #region fields

	        #region public fields

	        /// <summary>
	        /// The default capacity.
	        /// </summary>
	        public const int DefaultCapacity = 16;

	        /// <summary>
	        /// The items.
	        /// </summary>
	        public PathListItem[] Items;

	        /// <summary>
	        /// The count.
	        /// </summary>
	        public int Count;

	        /// <summary>
	        /// Is unique.
	        /// </summary>
	        public bool IsUnique;

	        #endregion

	        #endregion
	    }

	    #endregion

        #region private fields

	    /// <summary>
		/// The data.
		/// </summary>
        // Do not rename (binary serialization)
	    private readonly Data _data;

        /// <summary>
        /// User´s default path.
        /// </summary>
        [NonSerialized]
	    private string _userPath;

        /// <summary>
        /// Last used path.
        /// </summary>
        [NonSerialized]
	    private string _lastUsedPath;

        #endregion

        #region Comstructor

        /// <summary>
	    /// Creates a new <see cref="PathList"/> instance.
	    /// </summary>
	    private PathList(Data data)
		{
			_data = data;
		}

		/// <summary>
		/// Creates a new <see cref="PathList"/> instance.
		/// </summary>
		public PathList()
		{
			_data = new Data();
			_data.Items = new PathListItem[Data.DefaultCapacity];
		}

		/// <summary>
		/// Creates a new <see cref="PathList"/> instance.
		/// </summary>
		public PathList(int capacity)
		{
			if (capacity < 0)
                throw new BaseArgumentOutOfRangeException("capacity", capacity, "Argument cannot be negative.");			
			_data = new Data();
			_data.Items = new PathListItem[capacity];
		}

		/// <summary>
		/// Creates a new <see cref="PathList"/> instance.
		/// </summary>
		public PathList(PathList collection)
		{
            if (collection == null)
                throw new BaseArgumentNullException("collection");
			_data = new Data();
			// The new array is sized exactly to the source. InsertRange fills it without growing.
			_data.Items = new PathListItem[collection.Count];
			InsertRange(collection._data.Items, collection.Count);
        }

        /// <summary>
        /// Creates a new <see cref="PathList"/> instance.
        /// </summary>
        public PathList(PathListItem[] array)
        {
            if (array == null)
                throw new BaseArgumentNullException("array");
			_data = new Data();
			_data.Items = new PathListItem[array.Length];
			InsertRange(array, array.Length);
        }

        #endregion

        #region IPathList Members

        /// <summary>
	    /// Gets or sets the number of elements that the <see cref="PathList"/> can contain.
	    /// </summary>
	    /// <value>The capacity.</value>
	    public virtual int Capacity
		{
			get
			{
				return _data.Items.Length;
			}
			set
			{
				// Capacity can never drop below Count. A value equal to Count trims the array
				// exactly.
				if (value < _data.Count)
					throw new BaseArgumentOutOfRangeException("Capacity", value, "Value cannot be less than Count.");				
				_data.SetCapacity(value);
			}
		}

        /// <summary>
		/// Gets the number of elements actually contained in the <see cref="PathList"/>.
		/// </summary>
		public int Count
		{
			get 
			{ 
				return _data.Count; 
			}
		}

        /// <summary>
        /// Gets a value indicating whether the <see cref="PathList"/> has a fixed size.
        /// </summary>
        /// <value>True if the project list has a fixed size, false otherwise.</value>
        public virtual bool IsFixedSize
		{
			get 
			{ 
				return false; 
			}
		}

        /// <summary>
        /// Gets a value indicating whether the <see cref="PathList"/> is read-only.
        /// </summary>
        /// <value>True if the collection is read-only, false otherwise.</value>
        public virtual bool IsReadOnly
		{
			get 
			{ 
				return false; 
			}
		}

        /// <summary>
        /// Gets a value indicating whether access to the <see cref="PathList"/> is synchronized (thread-safe).
        /// </summary>
        /// <returns>True if access to the project list is synchronized (thread-safe); otherwise, false.</returns>
        public bool IsSynchronized
		{
			get 
			{ 
				return false; 
			}
		}

        /// <summary>
        /// Gets or sets a value indicating whether the <see cref="PathList"/> is allowed to contain duplicate elements.
        /// </summary>
        public virtual bool IsUnique
		{
			get 
			{ 
				return _data.IsUnique; 
			}
			set
			{
				// CheckUnique runs before the flag is stored. If a duplicate makes it throw,
				// IsUnique stays false.
				if (value == _data.IsUnique)
					return;
				if (value)
					CheckUnique();
				_data.IsUnique = value;
			}
		}

		/// <summary>
        /// Gets or sets the <see cref="PathListItem"/> element at a specified index.
		/// </summary>
		public virtual PathListItem this[int index]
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
				if (_data.IsUnique)
					CheckUnique(value, index);
				_data.Items[index] = value;
			}
		}

        /// <summary>
        /// Gets or sets the element at a specified index.
        /// </summary>
        object IList.this[int index]
        {
            get
            {
                return this[index];
            }
            set
            {
                this[index] = (PathListItem)value;
            }
        }
 
        /// <summary>
        /// Gets an object that can be used to synchronize access to the <see cref="PathList"/>.
        /// </summary>
        /// <returns>An object that can be used to synchronize access to the project list.</returns>
        public object SyncRoot
		{
			get 
			{ 
				// The shared Data object is the lock target, so a list and its read-only views
				// synchronize on the same object.
				return _data; 
			} 
		}

	    /// <summary>
	    /// Gets or sets the users default path.
	    /// Hint: usually on the desktop
	    /// </summary>
	    /// <value>The user path.</value>
	    public string UserPath
	    {
	        get { return _userPath; }
	        set { _userPath = value; }
	    }

	    /// <summary>
	    /// Returns the last used path.
	    /// </summary>
	    /// <value>The last used path.</value>
	    public string LastUsedPath
	    {
	        get { return _lastUsedPath; }
	        set { _lastUsedPath = value; }
	    }

	    /// <summary>
		/// Adds an object to the end of the <see cref="PathList"/>.
        /// </summary>
		public virtual int Add(PathListItem value)
		{
			// The uniqueness check runs before any change, so a rejected item leaves the list
			// untouched.
			if (_data.IsUnique)
				CheckUnique(value);
			int count = _data.Count;
			if (count == _data.Items.Length)
				_data.EnsureCapacity(count+1);
			_data.Items[count] = value;
			// The slot index is returned before the increment, so it is the new item's position.
			return _data.Count++;
		}

        /// <summary>
		/// Adds an object to the end of the <see cref="PathList"/>.
        /// </summary>
        int IList.Add(object value)
        {
            return Add((PathListItem)value);
        }

        /// <summary>
		/// Adds the elements of a <see cref="PathList"/> to the end of the <see cref="PathList"/>.
        /// </summary>
		public virtual void AddRange(PathList collection)
		{
            if (collection == null)
                throw new BaseArgumentNullException("collection");
			InsertRange(collection._data.Items, collection.Count);
        }

        /// <summary>
        /// Adds the elements of a PathListItem array to the end of the <see cref="PathList"/>.
        /// </summary>
        public virtual void AddRange(PathListItem[] array)
		{
            if (array == null)
                throw new BaseArgumentNullException("array");
			InsertRange(array, array.Length);
        }

        /// <summary>
        /// Uses a binary search algorithm to locate a specific element in the sorted <see cref="PathList"/> or a portion of it.
        /// </summary>
        public int BinarySearch(PathListItem value, IComparer comparer)
		{
			// The result is only meaningful if the first Count items are sorted by the same
			// comparer. A negative result is the bitwise complement of the insertion point.
			return Array.BinarySearch(_data.Items, 0, _data.Count, value, comparer);
		}

        /// <summary>
        /// Uses a binary search algorithm to locate a specific element in the sorted <see cref="PathList"/> or a portion of it.
        /// </summary>
        public int BinarySearch(int index, int count, PathListItem value, IComparer comparer)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			// The range must lie entirely within Count, not merely within the array's capacity.
			if ((index + count) > _data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");			
			return Array.BinarySearch(_data.Items, index, count, value, comparer);
        }

        /// <summary>
        /// Removes all elements from the <see cref="PathList"/>.
        /// </summary>
        public virtual void Clear()
		{
			if (_data.Count == 0)
				return;
			// Only the used slots are cleared. The array keeps its capacity.
			Array.Clear(_data.Items, 0, _data.Count);
			_data.Count = 0;
        }

        /// <summary>
        /// Creates a shallow copy of the <see cref="PathList"/>.
        /// </summary>
        public virtual object Clone()
		{
			// The copy shares the same item objects. Changing an item's properties through either
			// list affects both.
			PathList clone = new PathList(_data.Count);
			Array.Copy(_data.Items, 0, clone._data.Items, 0, _data.Count);
			clone._data.Count = _data.Count;
			clone._data.IsUnique = _data.IsUnique;
			return clone;
        }

        /// <summary>
        /// Determines whether an element is in the <see cref="PathList"/>.
        /// </summary>
        public bool Contains(PathListItem value)
		{
			return (IndexOf(value) >= 0);
        }

        /// <summary>
        /// Determines whether an element is in the <see cref="PathList"/>.
        /// </summary>
        bool IList.Contains(object value)
        {
            return Contains((PathListItem)value);
        }

        /// <summary>
        /// Copies the entire <see cref="PathList"/> to a compatible one-dimensional <see cref="Array"/>, starting at the beginning of the target array.
        /// </summary>
        public void CopyTo(PathListItem[] array)
		{
			((ICollection)this).CopyTo(array, 0);
        }

        /// <summary>
        /// Copies the entire <see cref="PathList"/> to a compatible one-dimensional <see cref="Array"/>, starting at the specified index of the target array.
        /// </summary>
        public void CopyTo(PathListItem[] array, int arrayIndex)
		{
			((ICollection)this).CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Copies the elements of the <see cref="PathList"/> collection to an <see cref="Array"/>, using the specified <see cref="Array"/> index.
        /// </summary>
        void ICollection.CopyTo(Array array, int arrayIndex)
		{
			_data.CheckTargetArray(array, arrayIndex);
			Array.Copy(_data.Items, 0, array, arrayIndex, _data.Count);
        }

        /// <summary>
        /// Enumerates the elements in a projects list.
        /// </summary>
        public IPathEnumerator GetEnumerator()
        {
            return new Enumerator(_data);
        }

        /// <summary>
        /// Returns an enumerator that iterates through the project list.
        /// </summary>
        /// <returns>An <see cref="T:System.Collections.IEnumerator" /> that can be used to iterate through the project list.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return (IEnumerator)GetEnumerator();
        }

        /// <summary>
        /// Searches for the specified object and returns the zero-based index of the first occurrence within the entire <see cref="PathList"/>.
        /// </summary>
        public int IndexOf(PathListItem value)
		{
			var count = _data.Count;
			var items = _data.Items;
			if (value == null)
			{
				for (int i = 0; i < count; ++i)
				{
					if (items[i] == null)
						return i;
				}
				return -1;
			}
            for (var i = 0; i < count; ++i)
			{
				if (value == items[i])
					return i;
			}
			return -1;
        }

        /// <summary>
		/// Searches for the specified object and returns the zero-based index of the first occurrence within the entire <see cref="PathList"/>.
        /// </summary>
        int IList.IndexOf(object value)
		{
			return IndexOf((PathListItem)value);
        }

        /// <summary>
		/// Inserts an element into the <see cref="PathList"/> at the specified index.
        /// </summary>
        public virtual void Insert(int index, PathListItem value)
		{
			int count = _data.Count;
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (index > count)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot exceed Count.");			
			if (_data.IsUnique)
				CheckUnique(value);
			if (count == _data.Items.Length)
				_data.EnsureCapacity(count+1);
			// Elements from index onward are shifted one slot up. Growth happens first, so there
			// is always room for the shift.
			if (index < count)
				Array.Copy(_data.Items, index, _data.Items, index+1, count-index);
			_data.Items[index] = value;
			_data.Count++;
        }

        /// <summary>
		/// Inserts an element into the <see cref="PathList"/> at the specified index.
        /// </summary>
        void IList.Insert(int index, object value)
		{
			Insert(index, (PathListItem)value);
        }

	    /// <summary>
	    /// Returns a new <see cref="PathList"/> that cannot be changed.
	    /// </summary>
	    public static PathList ReadOnly(PathList collection)
		{
            if (collection == null)
                throw new BaseArgumentNullException("collection");
			// The read-only view shares this list's Data instance. Changes made through the
			// original list stay visible through the view, and both report the same SyncRoot.
			return new ReadOnlyPathList(collection._data);
        }

        /// <summary>
        /// Removes the first occurrence of a specific object from the <see cref="PathList"/>.
        /// </summary>
        public void Remove(PathListItem value)
		{
			int index = IndexOf(value);
			if (index >= 0)
				RemoveAt(index);
        }

        /// <summary>
        /// Removes the first occurrence of a specific object from the <see cref="PathList"/>.
        /// </summary>
        void IList.Remove(object value)
		{
			Remove((PathListItem)value);
		}

        /// <summary>
        /// Removes the element at the specified index of the <see cref="PathList"/>.
        /// </summary>
        public virtual void RemoveAt(int index)
		{
			if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (index >= _data.Count)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument must be less than Count.");			
			int count = --_data.Count;
			PathListItem[] items = _data.Items;
			if (index < count)
				Array.Copy(items, index+1, items, index, count-index);
			// The vacated last slot is cleared so that the array holds no reference past Count.
			items[count] = null; // to allow proper GC
        }

        /// <summary>
        /// Removes a range of elements from the <see cref="PathList"/>.
        /// </summary>
        public virtual void RemoveRange(int index, int count)
		{
			if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if ((index + count) > _data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");			
			if (count == 0)
				return;
			// Count is reduced first, so the copy moves the tail after the removed range down.
			// Removing 2 items at index 1 from 5 copies the items at 3 and 4 to slots 1 and 2,
			// then clears slots 3 and 4.
			_data.Count -= count;
			if (index < _data.Count)
				Array.Copy(_data.Items, index+count, _data.Items, index, _data.Count-index);
			Array.Clear(_data.Items, _data.Count, count);
        }

        /// <summary>
        /// Reverses the order of the elements in the entire <see cref="PathList"/>.
        /// </summary>
        public virtual void Reverse()
		{
			if (_data.Count > 1)
				Array.Reverse(_data.Items, 0, _data.Count);
        }

        /// <summary>
        /// Reverses the order of the elements in the specified range.
        /// </summary>
        public virtual void Reverse(int index, int count)
		{
			if (index < 0)
				throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
				throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if ((index + count) > _data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");			
			if (count > 1 && _data.Count > 1)
				Array.Reverse(_data.Items, index, count);
        }

        /// <summary>
        /// Sorts the elements in the entire <see cref="PathList"/> by their paths, ignoring case.
        /// </summary>
        public virtual void Sort()
		{
			if (_data.Count > 1)
				Array.Sort(_data.Items.Take(_data.Count).Select(item => item.Path).ToArray(), _data.Items, 0, _data.Count, StringComparer.CurrentCultureIgnoreCase);
        }

        /// <summary>
        /// Sorts the elements in the entire <see cref="PathList"/> with a custom comparer.
        /// </summary>
        public virtual void Sort(IComparer comparer)
		{
			if (_data.Count > 1)
				Array.Sort(_data.Items, 0, _data.Count, comparer);
        }

        /// <summary>
        /// Sorts the elements in a range of elements in the <see cref="PathList"/> with a custom comparer.
        /// </summary>
        public virtual void Sort(int index, int count, IComparer comparer)
		{
			if (index < 0)
                throw new BaseArgumentOutOfRangeException("index", index, "Argument cannot be negative.");
			if (count < 0)
                throw new BaseArgumentOutOfRangeException("count", count, "Argument cannot be negative.");
			if ((index + count) > _data.Count)
				throw new ArgumentException("Arguments denote invalid range of elements.");			
			if (count > 1 && _data.Count > 1)
				Array.Sort(_data.Items, index, count, comparer);
        }

        /// <summary>
        /// Copies the elements of the <see cref="PathList"/> to a new <see cref="PathListItem"/> array.
        /// </summary>
        public PathListItem[] ToArray()
		{
			var result = new PathListItem[_data.Count];
			Array.Copy(_data.Items, result, _data.Count);
			return result;
        }

        /// <summary>
		/// Sets the capacity to the actual number of elements.
        /// </summary>
        public virtual void TrimToSize()
		{
			_data.SetCapacity(_data.Count);
        }

        #endregion

        #region public 
 
        /// <summary>
        /// Gets the users default path. Hint: usually that was the desktop.
        /// </summary>
        /// <returns>User´s default path.</returns>
        public string GetUserPath()
        {
            if (string.IsNullOrEmpty(_userPath))
                return GlobalConfig.GetLocalStoragePath(true);
            return _userPath;
        }

        /// <summary>
        /// Falls back to the first list entry, so the result is null when no last path is set and
        /// the list is empty.
        /// </summary>
        public string GetLastUsedPath()
        {
            if (string.IsNullOrEmpty(_lastUsedPath))
                return GetDefaultPath();
            return _lastUsedPath;
        }

        /// <summary>
        /// Returns the first path in the path list.
        /// Hint:  The first entry is the default one.
        /// </summary>
        /// <returns>Default path or null if list is empty.</returns>
        public string GetDefaultPath()
        {
            if (Count < 1)
                return null;
            // The first entry is the default. Callers depend on the order of the list.
            return this[0].Path;
        }

        /// <summary>
        /// Returns the PathListItem of the first path in the path list.
        /// Hint:  The first entry is the default one.
        /// </summary>
        /// <returns>Default path Item. This pointer is part of the collection!
        /// Make a copy of it if you want to use this item elsewhere.</returns>
        public PathListItem GetDefaultPathListItem()
        {
            if (Count < 1)
                return null;
            return this[0];
        }

        /// <summary>
        /// Attempts to locate a file by using a relative file name (common).
        /// </summary>
        /// <param name="relativePath">Relative file name.</param>
        /// <returns>Absolute path of the file</returns>
        public string GetAbsolutePath(string relativePath)
        {
            if (Count < 1)
                return null;

            IPathEnumerator enumerator = GetEnumerator();
            while(enumerator.MoveNext())
            {
                // List entries are tried in order, so an earlier folder containing the file wins
                // over a later one.
                string fullName = enumerator.Current.GetAbsolutePath(relativePath);
                if (fullName != null)
                    return fullName;
            }
            return null;
        }

        /// <summary>
        /// Attempts to get a relative path of a file name.
        /// </summary>
        /// <param name="filePath">Absolut file path.</param>
        /// <returns>Relative path or null if the path is not matching.</returns>
        public string GetRelativePath(string filePath)
        {
            if (Count < 1)
                return null;

            IPathEnumerator enumerator = GetEnumerator();
            while (enumerator.MoveNext())
            {
                string relativeName = enumerator.Current.GetRelativePath(filePath);
                if (relativeName != null)
                    return relativeName;
            }
            return null;
        }

        /// <summary>
        /// Asks every item of the list to guess the relative path of the file.
        /// The first guess found is returned, otherwise null is returned.
        /// </summary>
        public string TryGetRelativePath(string filePath)
        {
            if (Count < 1)
                return null;

            IPathEnumerator enumerator = GetEnumerator();
            while (enumerator.MoveNext())
            {
                string relativeName = enumerator.Current.TryGetRelativePath(filePath);
                if (relativeName != null)
                    return relativeName;
            }
            return null;
        }

        // searching for paths

        /// <summary>
        /// Adds the bath path.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <returns></returns>
        public int AddPath(string path)
        {
            return AddPath(path, PathFlags.None, null, PathLocation.UserDefinedPath);
        }

        /// <summary>
        /// Adds a new path item.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <returns></returns>
        public int AddPath(string path, PathFlags pathFlags, string userName, PathLocation location)
        {
            var item = new PathListItem(path, pathFlags, userName, location);
            return Add(item);
        }

        /// <summary>
        /// Adds a path that is a combination of base and sub path.
        /// Hint: if the combined path is empty (null) the method returns -1 and the entry is not added to the list. 
        /// </summary>
        /// <param name="basePath"></param>
        /// <param name="subPath"></param>
        /// <returns></returns>
        public int AddSplittedPath(string basePath, string subPath)
        {
            return AddSplittedPath(basePath, subPath, PathFlags.None, null, PathLocation.UserDefinedPath);
        }

        /// <summary>
        /// Adds the splitted path.
        /// </summary>
        /// <param name="basePath">The base path.</param>
        /// <param name="subPath">The sub path.</param>
        /// <param name="pathFlags">The path flags.</param>
        /// <param name="location">The location.</param>
        /// <returns></returns>
        public int AddSplittedPath(string basePath, string subPath, PathFlags pathFlags, string username = null, PathLocation location = PathLocation.UserDefinedPath)
        {
            // A null part adds nothing and returns -1. Empty strings are still combined and added.
            if (basePath == null || subPath == null)
                return -1;

            var item = new PathListItem(System.IO.Path.Combine(basePath, subPath), pathFlags, username, location);
            return Add(item);
        }

        /// <summary>
        /// Determines whether a given path is registered in the list.
        /// </summary>
        /// <param name="path">Path to check.</param>
        /// <returns></returns>
        public bool ContainsPath(string path)
        {
            return (IndexOfPath(path) >= 0);
        }

        /// <summary>
        /// Gets the index of the search path.
        /// </summary>
        /// <param name="path">Search path.</param>
        /// <returns>Index of the path or -1 if not found.</returns>
        public int IndexOfPath(string path)
        {
            // The comparison is case-insensitive, and the first match wins when paths repeat.
            if (string.IsNullOrEmpty(path))
                return -1;
            for (int i = 0; i < Count; ++i)
            {
                if (string.Compare(this[i].Path, path, true) == 0)
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// Removes an entry by the given path. If the path is found and removed true is
        /// returned, otherwise false.
        /// </summary>
        /// <param name="path">Path of item to remove.</param>
        /// <returns></returns>
        public bool RemovePath(string path)
        {
            int index = IndexOfPath(path);
            if (index >= 0)
            {
                RemoveAt(index);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Counts all sub folders of all paths in the list recursively.
        /// This makes a nice progress bar possible.
        /// </summary>
        /// <param name="statusDelegate">A pointer to a delegate that is invoked for every folder found.</param>
        /// <returns></returns>
        public int RecursiveCountFolders(RecursiveSearchStatus statusDelegate)
        {
            // The total counts every existing list root plus all its subfolders, plus the user
            // path. The user path is counted as one folder, and its subfolders are not walked.
            int counter = 0;
            // loop the list for the search paths
            foreach (PathListItem item in this)
            {
                // count the root path
                if (Directory.Exists(item.Path))
                {
                    if (statusDelegate != null)
                        statusDelegate(item.Path);
                    ++counter;
                    // count sub paths
                    counter += RecursiveCountFolders(item.Path, statusDelegate);
                }
            }
            // count the user defined path
            if (!string.IsNullOrEmpty(_userPath) && Directory.Exists(_userPath))
            {
                if (statusDelegate != null)
                    statusDelegate(_userPath);
                ++counter;
            }

            return counter;
        } 

        /// <summary>
        /// This method performs a recursive search down the list and all defined paths.
        /// To get informations if a path is being searched a static pointer to a function
        /// could be passed to the method.
        /// </summary>
        /// <param name="fileName">File name to search for.</param>
        /// <param name="statusDelegate">A pointer to a delegate that is invoked for every folder found.</param>
        /// <returns></returns>
        public string RecursiveSearchFile(string fileName, RecursiveSearchStatus statusDelegate)
        {
            if (string.IsNullOrEmpty(fileName))
                return null;
            string extension = Path.GetExtension(fileName);
            // The pattern narrows the listing to the extension. A name without an extension
            // searches "*.*". Either way, the full name is still matched below.
            string pattern = string.IsNullOrEmpty(extension) ? "*.*" : "*" + extension;
                        
            // loop the list for the search paths
            foreach (PathListItem item in this)
            {
                // start the search
                if (Directory.Exists(item.Path))
                {
                    if (statusDelegate != null)
                        statusDelegate(item.Path);
                    // List entries are searched in order, depth first, and the first hit wins. The
                    // user path is searched only when no list entry produced a match.
                    string path = RecursiveSearchFile(item.Path, fileName, pattern, statusDelegate);
                    if (!string.IsNullOrEmpty(path))
                        return path;
                }
            }

            // search the user defined path as well (if defined).
            if (!string.IsNullOrEmpty(_userPath) && Directory.Exists(_userPath))
            {
                if (statusDelegate != null)
                    statusDelegate(_userPath);
                string path = RecursiveSearchFile(_userPath, fileName, pattern, statusDelegate);
                if (!string.IsNullOrEmpty(path))
                    return path;
            }

            return null;
        }

        #endregion

        #region private helper

        private void InsertRange(PathListItem[] c, int itemCount)
		{
			if (itemCount == 0)
				return;
			if (_data.IsUnique)
            {
                for (int i = 0; i < itemCount; i++)
                {
                    CheckUnique(c[i]);
                    if (Array.IndexOf(c, c[i], 0, i) >= 0)
                        throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
                }
            }
			// The array grows once for the whole batch rather than once per item.
			if ((_data.Count+itemCount) > _data.Items.Length)
				_data.EnsureCapacity(_data.Count+itemCount);
			Array.Copy(c, 0, _data.Items, _data.Count, itemCount);
			_data.Count += itemCount;
		}

		/// <summary>
		/// This rejects an existing duplicate before uniqueness is switched on. IndexOf returns the
		/// first match, so a result below i means an earlier slot holds the same item. Index 0 is
		/// never checked because no slot lies before it.
		/// </summary>
		private void CheckUnique()
		{
			PathListItem[] items = _data.Items;
			for (int i = _data.Count - 1; i > 0; i--) // sufficient to iterate over the upper half only
			{
				// IndexOf compares with ==, and PathListItem declares no operator, so this is
				// reference equality. Two separate items with the same Path are not duplicates
				// here. Use IndexOfPath to compare by path text.
				if (IndexOf(items[i]) < i)
                    throw new InvalidOperationException("Collection cannot contain duplicate elements.");
			}	
		}
		
		private void CheckUnique(PathListItem value)
		{
			if (IndexOf(value) >= 0)
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
		}

		/// <summary>
		/// The index is the slot being overwritten. Finding the value already at that slot is
		/// allowed, so an item can be assigned back to its own position.
		/// </summary>
		private void CheckUnique(PathListItem value, int index)
		{
			int i = IndexOf(value);
            if (i >= 0 && i != index)
                throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
		}

        // Helper method for recursive search
        private static int RecursiveCountFolders(string dir, RecursiveSearchStatus status)
        {
            if (!Directory.Exists(dir))
                return 0;
            if (status != null)
                status(dir);

            string[] dirs = Directory.GetDirectories(dir);
            // Each level counts its immediate subfolders, then adds the counts from inside them. A
            // folder with 2 children, one of which has 3, gives 5.
            int count = dirs.Length;
            foreach(string folder in dirs)
            {
                count += RecursiveCountFolders(folder, status);
            }

            return count;
        }

        // Helper method for recursive search
        private static string RecursiveSearchFile(string dir, string fileName, string pattern, RecursiveSearchStatus status)
        {
            if (!Directory.Exists(dir))
                return null;
            if (status != null)
                status(dir);

            // search files
            string[] files = Directory.GetFiles(dir, pattern);
            // Files in a folder are checked before any of its subfolders are entered.
            foreach(string file in files)
            {
                // The name is matched as a case-insensitive suffix of the full path. A search for
                // "a.txt" also accepts "data.txt".
                if (file.EndsWith(fileName, StringComparison.OrdinalIgnoreCase))
                    return file;
            }
            // search folders
            string[] dirs = Directory.GetDirectories(dir);
            foreach(string path in dirs)
            {
                string file = RecursiveSearchFile(path, fileName, pattern, status);
                if (!string.IsNullOrEmpty(file))
                    return file;
            }
      
            return null;
        }
    
		#endregion

		#region NestedTypes

        /// <summary>
        /// Invoked for every folder that is visited during a recursive search.
        /// </summary>
        public delegate void RecursiveSearchStatus(string currentPath);
		
		/// <summary>
		/// Enumerates the elements of a projects list.
		/// </summary>
		[Serializable]
		private sealed class Enumerator : IPathEnumerator, IEnumerator
		{
			#region constructor

            internal Enumerator(Data data)
 			{
				_data = data;
				// The count is captured here and MoveNext compares against it. An Add or Remove
				// after this point makes the next MoveNext throw.
				_version = data.Count;
				_position = -1;
			}

            public PathListItem Current
			{
				get
				{
					if (_position < 0 || _position >= _data.Count)
						throw new InvalidOperationException("Enumerator is not on a collection element.");
					return _data.Items[_position];
				}
			}

            object IEnumerator.Current
            {
                get
                {
                    return Current;
                }
            }

			/// <summary>
			/// The enumerator takes the element count as its version, so only a change in Count
			/// invalidates it. Replacing an element through the indexer, sorting or reversing keeps
			/// the count the same, so iteration goes on over the changed contents without throwing.
			/// </summary>
			public bool MoveNext()
			{
				if (_version != _data.Count)
					throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
				// Iteration stops at the count captured at creation or at the last Reset. With
				// three elements, MoveNext returns true for positions 0, 1 and 2 and false at 3.
				return (++_position < _version);
			}
			
			public void Reset()
			{
				_version = _data.Count;
				_position = -1;		
			}

		    #endregion

			#region fields

			private readonly Data _data;
			private int _version;
			private int _position;

			#endregion
		} // end of class PathList.Enumerator

		/// <summary>
		/// A read-only <see cref="PathList"/>.
		/// </summary>
		private sealed class ReadOnlyPathList : PathList
		{
            public ReadOnlyPathList(Data data)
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
	
			public override PathListItem this[int index]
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
	
			public override int Add(PathListItem value)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}
	
			public override void AddRange(PathList collection)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}
	
            public override void AddRange(PathListItem[] array)
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}
	
			public override void Clear()
			{
                throw new NotSupportedException("Read-only collections cannot be modified.");
			}
		
			public override object Clone()
			{
				// base.Clone builds a new, separate PathList, and only its Data is wrapped here.
				// The cloned read-only view does not follow later changes to the source list.
				return new ReadOnlyPathList(((PathList)base.Clone())._data);
			}

			public override void Insert(int index, PathListItem value)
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
		} // end of nested class ReadOnlyPathList

	    #endregion
	}
	
	/// <summary>
	/// Represents one entry of a path list: a path with its flags, display name and location.
	/// </summary>
	public class PathListItem : ICloneable
	{
        /// <summary>
        /// Path of this item.
        /// </summary>
        private string _path;

        /// <summary>
        /// Path flags (readonly, network).
        /// </summary>
	    private PathFlags _pathFlags;

        /// <summary>
        /// User´s name.
        /// </summary>
        private string _userName;

        /// <summary>
        /// Location of the item.
        /// </summary>
        private PathLocation _locationType;

        /// <summary>
        /// True if this is used for popups. Else false.
        /// </summary>
	    private bool _allowPopups;

        /// <summary>
        /// Unique ID of the item.
        /// </summary>
	    private Guid _webId;

		#region constructor

	    public PathListItem()
            : this(string.Empty, PathFlags.None, null, PathLocation.UserDefinedPath)
		{
        }

        public PathListItem(string path, string userName, Guid webGuid)
            : this(path, userName)
        {
            // The GUID is assigned after the chained constructors have run, so it overrides the
            // default empty value.
            _webId = webGuid;
        }
        
	    public PathListItem(string path, string userName)
	        : this(path, PathFlags.None, userName, PathLocation.UserDefinedPath)
	    {
	        // Only this overload detects web addresses. The four-argument constructor takes the
	        // flags exactly as given.
	        if (IsNetworkPath(path))
            {
	            _pathFlags |= PathFlags.Network;
	        }
	    }

        public PathListItem(string path, PathFlags flags, string userName, PathLocation userDefinedPath)
		{
		    _locationType = userDefinedPath;
		    _path = path;
            _pathFlags = flags;
            // The display name defaults to the last path segment, so "C:\lib\parts" gives "parts".
            // A path with a trailing separator gives an empty name.
            _userName = string.IsNullOrEmpty(userName) ? System.IO.Path.GetFileName(path) : userName;
		}

        /// <summary>
        /// Copy constructor.
        /// </summary>
        public PathListItem(PathListItem source)
        {
            _path = source._path;
            _pathFlags = source._pathFlags;
            _userName = source._userName;
            _locationType = source._locationType;
            _allowPopups = source._allowPopups;
            // A copy never shares the source WebId. It gets a fresh one when the source has one,
            // and Guid.Empty otherwise.
            if (source.WebId != Guid.Empty)
                _webId = Guid.NewGuid();
        }

        #endregion

        #region public

        /// <summary>
        /// Clone an element. User must release it´s memory.
        /// </summary>
        /// <returns>Copy of this object.</returns>
        public object Clone()
        {
            return new PathListItem(this);
        }
  
	    /// <summary>
	    /// Gets or sets the path of this item.
	    /// Hint: if the item is readonly, then no path can be added.
	    /// This keeps the initial path anyway.
	    /// If the path is a network path, then the network flag is set.
	    /// </summary>
	    /// <value>The path.</value>
	    public string Path
	    {
	        get
	        {
	            return _path;
	        }
	        set
	        {
	            // item is readonly
	            if (FlagSet.AllFlagsSet(_pathFlags, PathFlags.ReadOnly))
	                return;

	            _path = value;
	            if (IsNetworkPath(_path))
	            {
	                // The Network flag is only ever added here. Assigning a local path later does
	                // not clear a flag set earlier.
	                _pathFlags |= PathFlags.Network;
                    // Generate a new GUID for this
                    if (_webId == Guid.Empty)
                        _webId = Guid.NewGuid();
	            }
	        }
	    }

	    /// <summary>
	    /// Gets or sets the flags of this Path.
	    /// </summary>
	    /// <value>The flags.</value>
	    public PathFlags Flags
	    {
	        get
	        {
	            return _pathFlags;
	        }
	        set
	        {
                _pathFlags = value;
	        }
	    }

	    /// <summary>
	    /// Gets or sets the if the IsReadOnly flag is set.
	    /// </summary>
	    /// <value><c>true</c> if is read only; otherwise, <c>false</c>.</value>
	    public bool IsReadOnly
	    {
	        get
	        {
	            return ((_pathFlags & PathFlags.ReadOnly) == PathFlags.ReadOnly);
	        }
	        set
	        {
                if (value)
                    _pathFlags |= PathFlags.ReadOnly;
                else
                    _pathFlags &= ~PathFlags.ReadOnly;
	        }
	    }

	    /// <summary>
	    /// Gets or sets the if the IsNetwork flag is set.
	    /// </summary>
	    /// <value><c>true</c> if is network; otherwise, <c>false</c>.</value>
	    public bool IsNetwork
	    {
	        get
	        {
	            return ((_pathFlags & PathFlags.Network) == PathFlags.Network);
	        }
	        set
	        {
                if (value)
                    _pathFlags |= PathFlags.Network;
                else
                    _pathFlags &= ~PathFlags.Network;
	        }
	    }

	    /// <summary>
	    /// Gets or sets the name of the user.
	    /// Hint: if empty, the last folder segment of the path is used.
	    /// </summary>
	    /// <value>The name of the user.</value>
	    public string UserName
	    {
	        get
	        {
	            return _userName;
	        }
	        set
	        {
	            _userName = value;
	        }
	    }

	    /// <summary>
	    /// Gets or sets the type of the user defined path.
	    /// </summary>
	    /// <value>The type of the location.</value>
	    public PathLocation LocationType
	    {
	        get
	        {
	            return _locationType;
	        }
	        set
	        {
	            _locationType = value;
	        }
	    }

	    /// <summary>
	    /// Gets the web id. Could be empty.
	    /// </summary>
	    /// <value>The web id.</value>
        public Guid WebId
	    {
	        get
	        {
	            return _webId;
	        }
	    }

	    /// <summary>
	    /// Gets or sets a value indicating whether [allows popups].
	    /// </summary>
	    /// <value><c>true</c> if [allows popups]; otherwise, <c>false</c>.</value>
	    public bool AllowPopups
	    {
	        get
	        {
	            return _allowPopups;
	        }
	        set
	        {
	            _allowPopups = value;
	        }
	    }

	    /// <summary>
	    /// Returns an asolute path that combines the relative path with the item´s path.
	    /// </summary>
	    /// <param name="relativePath">Relative path that has to be combined with the item´s path.</param>
	    /// <returns></returns>
	    public string GetAbsolutePath(string relativePath)
	    {
	        if (_path == null || relativePath == null)
	            return null;
	        // A path that does not start with the relative marker counts as absolute and is
	        // returned unchanged, without any check that it exists.
	        if (!IsRelativePath(relativePath))
	            return relativePath; // it is an asolute path

            // Web paths are fetched differently...
            if (IsNetwork)
            {
                string combination = (string)_path.Clone();
                if (!combination.EndsWith("/"))
                    combination += "/";

                // The first character is the relative marker. It is cut off here, and then one
                // leading separator is removed.
                combination += RemoveLeadingSeparatorChar(relativePath.Remove(0, 1));
                return combination;
            }

            try
            {
                // remove the asterisk or it will not work.
                string combination = System.IO.Path.Combine(
                                  _path, RemoveLeadingSeparatorChar(relativePath.Remove(0, 1)));
                if (File.Exists(combination))
                    return combination;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
            }

	        return null;
	    }

	    /// <summary>
	    /// Gets the relative path (start with asterisk) of an absolute file name. 
	    /// </summary>
	    /// <param name="filePath">File path to cut.</param>
	    /// <returns>Relative path if the item´s path matches whith the beginning of the file path, else null.</returns>
	    public string GetRelativePath(string filePath)
	    {
	        if (_path == null || filePath == null)
	            return null;
	        // A file path shorter than the item path cannot start with it. This check also keeps
	        // the Substring call in range.
	        if (filePath.Length < _path.Length)
	            return null;
	        // The prefix is compared case-insensitively. With item path "C:\Lib" and file
	        // "c:\lib\sub\a.txt", the remainder "\sub\a.txt" becomes the marker plus "sub\a.txt".
	        if (string.Compare(filePath.Substring(0, _path.Length), _path, true) == 0)
	        {
	            string path = filePath.Substring(_path.Length, filePath.Length - _path.Length);
                try
                {
                    return System.IO.Path.Combine(GlobalConfig.RelativePathAsteriskChar.ToString(), RemoveLeadingSeparatorChar(path));
                }
                catch (Exception e)
                {
                    Logging.Log(this, e);
                }
	        }
	        return null;
	    }

	    /// <summary>
	    /// This method guesses the relative path by looking for the file project in 
	    /// file name. That works only if the project appears in the file name in first
	    /// instance with last part of it´s path. If the project could be found
	    /// the method returns the relative path, otherwise null is returned.
	    /// </summary>
	    public string TryGetRelativePath(string filePath)
	    {
	        if (string.IsNullOrEmpty(_path) || string.IsNullOrEmpty(filePath))
	            return null;

	        // Only the last non-empty segment of the item path is used as the anchor. For
	        // "C:\data\parts\", the anchor is "parts".
	        string fileName = _path.Split(new[] { System.IO.Path.DirectorySeparatorChar }, StringSplitOptions.RemoveEmptyEntries).Last();
	        if (string.IsNullOrEmpty(fileName))
	            return null;

	        // The first occurrence of the anchor anywhere in the file path is used,
	        // case-insensitively. For "D:\copy\parts\x.dwg", the remainder is "\x.dwg", which
	        // becomes the marker plus "x.dwg".
	        int index = filePath.IndexOf(fileName, StringComparison.OrdinalIgnoreCase);
	        // The anchor must be followed by at least one character. A file path that ends exactly
	        // with the anchor yields no guess.
	        if (index >= 0 && index + fileName.Length < filePath.Length)
	        {
	            string path = filePath.Substring(index + fileName.Length);
                try
                {
                    // this new make a relative path
                    path = System.IO.Path.Combine(GlobalConfig.RelativePathAsteriskChar.ToString(), RemoveLeadingSeparatorChar(path));
                }
                catch (Exception e)
                {
                    Logging.Log(this, e);
            	}

                // A guess is accepted only if it resolves against this item's own path to an
                // existing file.
                string absoluteName = GetAbsolutePath(path);
	            if (!string.IsNullOrEmpty(absoluteName) && File.Exists(absoluteName))
	                return path;
	        }
	        return null;
	    }

        /// <summary>
        /// Attempts to find the subpath of this path by combining it with a base path.
        /// If the subpath could be extracted correctly, it is returned, otherwise null is returned.
        /// </summary>
        /// <param name="basePath">A base path.</param>
        public string GetSubPath(string basePath)
        {
            if (_path == null || basePath == null)
                return null;
            if (_path.Length < basePath.Length)
                return null;
            if (string.Compare(_path.Substring(0, basePath.Length), basePath, true) == 0)
                return RemoveLeadingSeparatorChar(_path.Substring(basePath.Length, _path.Length - basePath.Length));
            return null;
        }

        /// <summary>
        /// Checks if a path a relative path.
        /// </summary>
        public static bool IsRelativePath(string path)
        {
            if (string.IsNullOrEmpty(path))
                return false;
            return path[0] == GlobalConfig.RelativePathAsteriskChar;
        }

        /// <summary>
        /// Removes a leading separator char if found.
        /// </summary>
        public static string RemoveLeadingSeparatorChar(string path)
        {
            if (string.IsNullOrEmpty(path))
                return path;
            // Only one leading character is removed. A path starting with "\\" keeps its second
            // separator.
            if (path[0] == System.IO.Path.DirectorySeparatorChar || path[0] == System.IO.Path.AltDirectorySeparatorChar || 
                path[0] == System.IO.Path.VolumeSeparatorChar || path[0] == '/')
                return path.Remove(0, 1);
            return path;
        }

	    /// <summary>
	    /// Determines whether a given path is a network path.
	    /// </summary>
	    /// <param name="path">The path.</param>
	    /// <returns></returns>
	    public static bool IsNetworkPath(string path)
	    {
            if (string.IsNullOrEmpty(path))
                return false;
            if (path.StartsWith(Uri.UriSchemeHttp + Uri.SchemeDelimiter) || path.StartsWith(Uri.UriSchemeHttps + Uri.SchemeDelimiter) || 
                path.StartsWith(Uri.UriSchemeFtp + Uri.SchemeDelimiter) || path.StartsWith("www."))
                return true;
            return false;
	    }

	    #endregion
	}

    /// <summary>
    /// Represents a preview information of one loader.
    /// </summary>
    public class PreviewInfo : IDisposable
    {
        #region fields

        private string _name;
        private string _description;
        private readonly System.Drawing.Image _image;
        private bool _disposed;

        #endregion

        #region constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="PreviewInfo"/> class.
        /// </summary>
        public PreviewInfo(string name, string description, System.Drawing.Image image)
        {
            _name = name;
            _description = description;
            _image = image;
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Disposes this instance and all data of it.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);              
        }

        #endregion

        #region protected

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            // Repeated Dispose calls are ignored after the first.
            if (!_disposed)
            {
                // This object owns the image, so disposing it also disposes the image and leaves
                // the Image property pointing at a disposed object.
                if (disposing)
                {
                    // Dispose managed resources.
                    if (_image != null)
                        _image.Dispose();
                }

                _disposed = true;         
            }
        }

        #endregion

        #region public properties

        /// <summary>
        /// Name of the loader.
        /// </summary>
        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
            }
        }

        /// <summary>
        /// Description of the loader.
        /// </summary>
        public string Description
        {
            get
            {
                return _description;
            }
            set
            {
                _description = value;
            }
        }

        /// <summary>
        /// Gets the image of the Preview.
        /// </summary>
        public System.Drawing.Image Image
        {
            get
            {
                return _image;
            }
        }
        #endregion
    }

    /// <summary>
    /// Text file reader.
    /// </summary>
    public class TextLoader : ITextLoader
    {
        #region fields

        private FileTypeDescriptionList _supportedFileTypes;

        #endregion

        #region constructor

        public TextLoader()
        {
            _supportedFileTypes = new FileTypeDescriptionList(1);
            _supportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strTextFileDescription"), ".txt"));
        }
        #endregion

        #region ILoader Members

        /// <summary>
        /// Gets the plugin´s name as string.
        /// </summary>
        public virtual string Name
        {
            get
            {
                return "Torvolio Text Loader";
            }
        }

        /// <summary>
        /// Gets the supported file types of this loader.
        /// </summary>
        public virtual FileTypeDescriptionList SupportedFileTypes
        {
            get
            {
                return _supportedFileTypes;
            }
        }

        #endregion 

        #region ITextLoader Members

        /// <summary>
        /// Loads the file. This function can return false if the file could not been loaded.
        /// This is normal if the file could not be read as a text file and no error occured. 
        /// </summary>
        /// <param name="richTextBox">RichText object to fill.</param>
        /// <param name="fileName">File to load.</param>
        /// <returns>False if the file could not be loaded.</returns> 
        public virtual bool Load(System.Windows.Forms.RichTextBox richTextBox, string fileName)
        {
            if (richTextBox == null)
                return false;
            try
            {
                // A missing file or a missing text box returns false rather than throwing. Read
                // errors are logged and also return false.
                if (!System.IO.File.Exists(fileName))
                    return false;
                // PlainText mode reads the file as plain text, not as RTF.
                richTextBox.LoadFile(fileName, System.Windows.Forms.RichTextBoxStreamType.PlainText);
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, "Load", e.ToString(), LoggingType.ExceptionCaught);
                return false;
            }
        }

        #endregion
    }

    /// <summary>
    /// Text file writer.
    /// </summary>
    public class TextWriter : Writer, ITextWriter
    {
        #region constructor

        public TextWriter()
            : base(1)
        {
            SupportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strTextFileDescription"), ".txt"));
        }

        #endregion

        #region IWriter Members

        /// <summary>
        /// Gets the plugin´s name as string.
        /// </summary>
        public override string Name
        {
            get
            {
                return "Torvolio Text Writer";
            }
        }

        #endregion

        #region ITextWriter Members

        /// <summary>
        /// Saves the current text document. This function can return false if the file could not be saved.
        /// This is normal if the file could not be saved as a text file and no error occured.
        /// </summary>
        /// <param name="richTextBox">RichText object to save.</param>
        /// <param name="fileName">File name to save to.</param>
        /// <returns>False if the file could not be saved.</returns>
        public virtual bool Write(System.Windows.Forms.RichTextBox richTextBox, string fileName)
        {
            // Unlike Load, a missing text box throws here, while a null or empty file name only
            // returns false.
            if (richTextBox == null)
                throw new BaseArgumentNullException("richTextBox");
            if (fileName == null || fileName == string.Empty)
                return false;

            string realName = ValidateFileExtension(fileName);
            try
            {
                // The name produced by ValidateFileExtension is the one written to, not the name
                // the caller passed in.
                richTextBox.SaveFile(realName, System.Windows.Forms.RichTextBoxStreamType.PlainText);
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, "Write", e.ToString(), LoggingType.ExceptionCaught);
                return false;
            }
        }

        #endregion
    }
}
