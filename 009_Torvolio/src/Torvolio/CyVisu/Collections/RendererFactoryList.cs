/*
 * Keeps an ordered list of renderer factories in a List<IRendererFactory> and exposes it through
 * typed members and through untyped IList and ICollection members, which cast or convert their
 * argument and hand it on to the typed ones. Each member that changes the list calls CheckWritable
 * before touching it. ReadOnly returns a view over the same inner list, so the view refuses
 * changes but shows those made through its source. The nested Enumerator reads the live inner list
 * and throws once the element count differs from the count it saw when created.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Collections
{
	/// <summary>
	/// Implements the <see cref="IRendererFactoryList"/> interface on a list whose size grows as required.
	/// Elements are compared by reference.
	/// </summary>
	[Serializable]
	public class RendererFactoryList : IRendererFactoryList, IList, ICloneable
	{
		/// <summary>
		/// Shared, not copied, between a list and each read-only view that ReadOnly makes from it.
		/// </summary>
		private readonly List<IRendererFactory> _items;
		/// <summary>
		/// False for lists built by the public constructors; only the private constructor behind
		/// ReadOnly sets it.
		/// </summary>
		private readonly bool _readOnly;

		public RendererFactoryList()
		{
			_items = new List<IRendererFactory>();
		}

		public RendererFactoryList(int capacity)
		{
			_items = new List<IRendererFactory>(capacity);
		}

		/// <summary>
		/// Copies the element references into a fresh inner list: later adds or removes in one list
		/// don't reach the other, but the factories are the same objects.
		/// </summary>
		public RendererFactoryList(RendererFactoryList collection)
		{
			if (collection == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");
			_items = new List<IRendererFactory>(collection._items);
		}

		public RendererFactoryList(IRendererFactory[] array)
		{
			if (array == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("array");
			_items = new List<IRendererFactory>(array);
		}

		/// <summary>
		/// A read-only view sharing the items of the list it was made from.
		/// </summary>
		private RendererFactoryList(List<IRendererFactory> items, bool readOnly)
		{
			_items = items;
			_readOnly = readOnly;
		}

		public int Count { get { return _items.Count; } }
		public bool IsFixedSize { get { return _readOnly; } }
		public bool IsReadOnly { get { return _readOnly; } }
		public bool IsSynchronized { get { return false; } }
		/// <summary>
		/// A read-only view hands back the same object as its source, so both lock on one root.
		/// </summary>
		public object SyncRoot { get { return _items; } }

		public IRendererFactory this[int index]
		{
			get
			{
				if (index < 0 || index >= _items.Count)
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument must be at least 0 and less than Count.");
				return _items[index];
			}
			set
			{
				// The writability check runs before the range check, so a read-only list throws
				// NotSupportedException even for a bad index.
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
			set { this[index] = (IRendererFactory)value; }
		}

		public int Add(IRendererFactory value)
		{
			CheckWritable();
			_items.Add(value);
			return _items.Count - 1;
		}

		int IList.Add(object value)
		{
			return Add((IRendererFactory)value);
		}

		public void AddRange(RendererFactoryList collection)
		{
			if (collection == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");
			CheckWritable();
			// The snapshot is taken before appending, so passing this list, or a view of it, adds
			// each element once: [a, b] becomes [a, b, a, b].
			_items.AddRange(collection._items.ToArray());
		}

		public void AddRange(IRendererFactory[] array)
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

		public bool Contains(IRendererFactory value)
		{
			return IndexOf(value) >= 0;
		}

		bool IList.Contains(object value)
		{
			// An object that is not a renderer factory becomes null here, so the search then looks
			// for a null element.
			return Contains(value as IRendererFactory);
		}

		public int IndexOf(IRendererFactory value)
		{
			// Linear search by reference: an overridden Equals plays no part, and the first match
			// is returned.
			for (int i = 0; i < _items.Count; i++)
			{
				if (Object.ReferenceEquals(_items[i], value))
					return i;
			}
			return -1;
		}

		int IList.IndexOf(object value)
		{
			return IndexOf(value as IRendererFactory);
		}

		public void Insert(int index, IRendererFactory value)
		{
			CheckWritable();
			// Unlike the indexer, index may equal Count, which appends: with 3 elements, Insert(3,
			// x) puts x last.
			if (index < 0 || index > _items.Count)
				throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("index", index, "Argument must be at least 0 and not more than Count.");
			_items.Insert(index, value);
		}

		void IList.Insert(int index, object value)
		{
			Insert(index, (IRendererFactory)value);
		}

		public void Remove(IRendererFactory value)
		{
			// Removes only the first occurrence; a value not in the list is ignored, though a
			// read-only list throws even then.
			CheckWritable();
			int index = IndexOf(value);
			if (index >= 0)
				_items.RemoveAt(index);
		}

		void IList.Remove(object value)
		{
			Remove(value as IRendererFactory);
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
			// Sorts a copy and refills the inner list in sorted order; Count is unchanged
			// afterwards, so a running enumerator does not notice.
			IRendererFactory[] array = _items.ToArray();
			// A null comparer falls back to each element's IComparable; Array.Sort is not stable,
			// so equal elements may swap places.
			Array.Sort(array, comparer);
			_items.Clear();
			_items.AddRange(array);
		}

		public IRendererFactory[] ToArray()
		{
			return _items.ToArray();
		}

		public void CopyTo(IRendererFactory[] array, int arrayIndex)
		{
			_items.CopyTo(array, arrayIndex);
		}

		void ICollection.CopyTo(Array array, int arrayIndex)
		{
			((ICollection)_items).CopyTo(array, arrayIndex);
		}

		public IRendererFactoryEnumerator GetEnumerator()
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
			// Copies from the inner list, so cloning a read-only view also gives a writable list.
			return new RendererFactoryList(_items.ToArray());
		}

		public static RendererFactoryList ReadOnly(RendererFactoryList collection)
		{
			if (collection == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("collection");
			// Applied to a view, this returns another view of the same inner list.
			return new RendererFactoryList(collection._items, true);
		}

		private void CheckWritable()
		{
			if (_readOnly)
				throw new NotSupportedException("Read-only collections cannot be modified.");
		}

		[Serializable]
		private sealed class Enumerator : IRendererFactoryEnumerator, IEnumerator
		{
			private readonly List<IRendererFactory> _items;
			/// <summary>
			/// Count at creation, which MoveNext compares with the live count.
			/// </summary>
			private readonly int _count;
			private int _index = -1;

			internal Enumerator(List<IRendererFactory> items)
			{
				_items = items;
				_count = items.Count;
			}

			public IRendererFactory Current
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
				// With 2 elements, successive calls move the index to 0, 1 and 2 and return true,
				// true, false; replacing an element keeps Count and goes unnoticed.
				return ++_index < _count;
			}

			public void Reset()
			{
				// The count taken at creation is kept, so after an add or remove the next MoveNext
				// still throws.
				_index = -1;
			}
		}
	}
}
