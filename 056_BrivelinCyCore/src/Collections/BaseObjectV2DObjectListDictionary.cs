using System;
using System.Collections;
using System.Collections.Generic;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// Enumerates the pairs of a <see cref="BaseObjectV2DObjectListDictionary"/>.
	/// </summary>
	public interface IBaseObjectV2DObjectListEnumerator : IEnumerator
	{
		new BaseObjectV2DObjectListPair Current { get; }
	}

	/// <summary>
	/// The 2D view objects of each base object of a 2D view manager, kept in the order of the
	/// comparer (the drawing order).
	/// </summary>
	public class BaseObjectV2DObjectListDictionary : IEnumerable
	{
		private readonly IComparer comparer;
		private readonly List<BaseObjectV2DObjectListPair> pairs = new List<BaseObjectV2DObjectListPair>();

		public BaseObjectV2DObjectListDictionary(IComparer comparer)
		{
			this.comparer = comparer;
		}

		public int Count
		{
			get { return this.pairs.Count; }
		}

		public V2DObjectList this[BaseObject key]
		{
			get
			{
				int index = this.IndexOfKey(key);
				return index >= 0 ? this.pairs[index].Value : null;
			}
		}

		/// <summary>
		/// Adds the object's view objects at the object's place in the drawing order; an object
		/// that is held already throws.
		/// </summary>
		public int Add(BaseObject key, V2DObjectList value)
		{
			if (key == null)
			{
				throw new ArgumentNullException("key");
			}

			if (this.IndexOfKey(key) >= 0)
			{
				throw new ArgumentException("The object is held already.", "key");
			}

			int index = 0;
			while (index < this.pairs.Count && this.comparer.Compare(this.pairs[index].Key, key) <= 0)
			{
				index++;
			}

			this.pairs.Insert(index, new BaseObjectV2DObjectListPair(key, value));
			return index;
		}

		public bool ContainsKey(BaseObject key)
		{
			return this.IndexOfKey(key) >= 0;
		}

		public int IndexOfKey(BaseObject key)
		{
			return this.pairs.FindIndex(p => p.Key == key);
		}

		public void Remove(BaseObject key)
		{
			int index = this.IndexOfKey(key);
			if (index >= 0)
			{
				this.pairs.RemoveAt(index);
			}
		}

		public void Clear()
		{
			this.pairs.Clear();
		}

		public IBaseObjectV2DObjectListEnumerator GetEnumerator()
		{
			return new Enumerator(this.pairs.ToArray());
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return this.GetEnumerator();
		}

		private sealed class Enumerator : IBaseObjectV2DObjectListEnumerator
		{
			private readonly BaseObjectV2DObjectListPair[] items;
			private int index = -1;

			internal Enumerator(BaseObjectV2DObjectListPair[] items)
			{
				this.items = items;
			}

			public BaseObjectV2DObjectListPair Current
			{
				get { return this.items[this.index]; }
			}

			object IEnumerator.Current
			{
				get { return this.Current; }
			}

			public bool MoveNext()
			{
				return ++this.index < this.items.Length;
			}

			public void Reset()
			{
				this.index = -1;
			}
		}
	}
}
