/*
 * Keeps an ordered list of scene nodes in a List<ISceneNode> and offers it through typed members
 * and through untyped IList and ICollection members, which cast or convert their argument and
 * forward to the typed ones. Each member that changes the list calls CheckWritable before touching
 * it. A view from ReadOnly shares the inner list, so it refuses changes but shows those made
 * through its source. The nested Enumerator walks the live inner list and throws once the element
 * count differs from the count it saw at creation.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Collections
{
	/// <summary>
	/// Implements the <see cref="ISceneNodeList"/> interface on a list whose size grows as required.
	/// Elements are compared by reference.
	/// </summary>
	[Serializable]
	public class SceneNodeList : ISceneNodeList, IList, ICloneable
	{
		/// <summary>
		/// Shared, not copied, between a list and each read-only view that ReadOnly makes from it.
		/// </summary>
		private readonly List<ISceneNode> _items;
		/// <summary>
		/// False for lists built by the public constructors; only the private constructor used by
		/// ReadOnly sets it.
		/// </summary>
		private readonly bool _readOnly;

		public SceneNodeList()
		{
			_items = new List<ISceneNode>();
		}

		public SceneNodeList(int capacity)
		{
			_items = new List<ISceneNode>(capacity);
		}

		/// <summary>
		/// Copies the node references into a new inner list: later adds or removes in one list
		/// don't show in the other, but the nodes are shared.
		/// </summary>
		public SceneNodeList(SceneNodeList collection)
		{
			if (collection == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");
			_items = new List<ISceneNode>(collection._items);
		}

		public SceneNodeList(ISceneNode[] array)
		{
			if (array == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("array");
			_items = new List<ISceneNode>(array);
		}

		/// <summary>
		/// A read-only view sharing the items of the list it was made from.
		/// </summary>
		private SceneNodeList(List<ISceneNode> items, bool readOnly)
		{
			_items = items;
			_readOnly = readOnly;
		}

		public int Count { get { return _items.Count; } }
		public bool IsFixedSize { get { return _readOnly; } }
		public bool IsReadOnly { get { return _readOnly; } }
		public bool IsSynchronized { get { return false; } }
		/// <summary>
		/// A read-only view returns the same object as its source, so both lock on one root.
		/// </summary>
		public object SyncRoot { get { return _items; } }

		public ISceneNode this[int index]
		{
			get
			{
				if (index < 0 || index >= _items.Count)
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument must be at least 0 and less than Count.");
				return _items[index];
			}
			set
			{
				// Writability is checked before the index, so a read-only list throws
				// NotSupportedException even for an index out of range.
				CheckWritable();
				if (index < 0 || index >= _items.Count)
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument must be at least 0 and less than Count.");
				_items[index] = value;
			}
		}

		object IList.this[int index]
		{
			get { return this[index]; }
			// A value of another type throws InvalidCastException; null passes the cast and is
			// stored.
			set { this[index] = (ISceneNode)value; }
		}

		public int Add(ISceneNode value)
		{
			CheckWritable();
			_items.Add(value);
			return _items.Count - 1;
		}

		int IList.Add(object value)
		{
			return Add((ISceneNode)value);
		}

		public void AddRange(SceneNodeList collection)
		{
			if (collection == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");
			CheckWritable();
			// The snapshot is taken before appending, so passing this list, or a view of it, adds
			// each node once: [a, b] becomes [a, b, a, b].
			_items.AddRange(collection._items.ToArray());
		}

		public void AddRange(ISceneNode[] array)
		{
			if (array == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("array");
			CheckWritable();
			_items.AddRange(array);
		}

		public void Clear()
		{
			CheckWritable();
			_items.Clear();
		}

		public bool Contains(ISceneNode value)
		{
			return IndexOf(value) >= 0;
		}

		bool IList.Contains(object value)
		{
			// An object that is not a scene node becomes null here, so the search then looks for a
			// null element.
			return Contains(value as ISceneNode);
		}

		public int IndexOf(ISceneNode value)
		{
			// Linear search by reference: an overridden Equals is not used, and the first match
			// wins.
			for (int i = 0; i < _items.Count; i++)
			{
				if (Object.ReferenceEquals(_items[i], value))
					return i;
			}
			return -1;
		}

		int IList.IndexOf(object value)
		{
			return IndexOf(value as ISceneNode);
		}

		public void Insert(int index, ISceneNode value)
		{
			CheckWritable();
			// Unlike the indexer, index may equal Count, which appends: with 2 nodes, Insert(2, x)
			// puts x last.
			if (index < 0 || index > _items.Count)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument must be at least 0 and not more than Count.");
			_items.Insert(index, value);
		}

		void IList.Insert(int index, object value)
		{
			Insert(index, (ISceneNode)value);
		}

		public void Remove(ISceneNode value)
		{
			// Only the first occurrence is removed; a node not in the list is ignored, but a
			// read-only list throws even then.
			CheckWritable();
			int index = IndexOf(value);
			if (index >= 0)
				_items.RemoveAt(index);
		}

		void IList.Remove(object value)
		{
			Remove(value as ISceneNode);
		}

		public void RemoveAt(int index)
		{
			CheckWritable();
			if (index < 0 || index >= _items.Count)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument must be at least 0 and less than Count.");
			_items.RemoveAt(index);
		}

		public void Sort(IComparer comparer)
		{
			CheckWritable();
			// Sorts a copy and refills the inner list in the new order; Count stays the same, so a
			// running enumerator does not notice.
			ISceneNode[] array = _items.ToArray();
			// A null comparer falls back to each element's IComparable; Array.Sort is not stable,
			// so equal nodes may swap places.
			Array.Sort(array, comparer);
			_items.Clear();
			_items.AddRange(array);
		}

		public ISceneNode[] ToArray()
		{
			return _items.ToArray();
		}

		public void CopyTo(ISceneNode[] array, int arrayIndex)
		{
			_items.CopyTo(array, arrayIndex);
		}

		void ICollection.CopyTo(Array array, int arrayIndex)
		{
			((ICollection)_items).CopyTo(array, arrayIndex);
		}

		public ISceneNodeEnumerator GetEnumerator()
		{
			return new Enumerator(_items);
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return new Enumerator(_items);
		}

		/// <summary>
		/// The copy is a new writable list holding the same elements.
		/// </summary>
		public virtual object Clone()
		{
			// Copies from the inner list, so cloning a read-only view also yields a writable list.
			return new SceneNodeList(_items.ToArray());
		}

		public static SceneNodeList ReadOnly(SceneNodeList collection)
		{
			if (collection == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");
			// On a view, this gives another view of the same inner list.
			return new SceneNodeList(collection._items, true);
		}

		private void CheckWritable()
		{
			if (_readOnly)
				throw new NotSupportedException("Read-only collections cannot be modified.");
		}

		[Serializable]
		private sealed class Enumerator : ISceneNodeEnumerator, IEnumerator
		{
			private readonly List<ISceneNode> _items;
			/// <summary>
			/// Count at creation, which MoveNext compares with the live count.
			/// </summary>
			private readonly int _count;
			private int _index = -1;

			internal Enumerator(List<ISceneNode> items)
			{
				_items = items;
				_count = items.Count;
			}

			public ISceneNode Current
			{
				get
				{
					// Checked against the live count, so after MoveNext has returned false (index
					// equal to Count) Current throws.
					if (_index < 0 || _index >= _items.Count)
						throw new InvalidOperationException("Enumerator is not on a collection element.");
					return _items[_index];
				}
			}

			object IEnumerator.Current
			{
				get { return Current; }
			}

			public bool MoveNext()
			{
				// Adding or removing elements while enumerating ends the enumeration.
				if (_count != _items.Count)
					throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
				// With 2 nodes, successive calls move the index to 0, 1 and 2 and return true,
				// true, false; replacing a node keeps Count and goes unnoticed.
				return ++_index < _count;
			}

			public void Reset()
			{
				// The count from creation is kept, so after an add or remove the next MoveNext
				// still throws.
				_index = -1;
			}
		}
	}
}
