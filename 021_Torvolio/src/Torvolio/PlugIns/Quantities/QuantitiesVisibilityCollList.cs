using System;
using System.Collections;
using System.Collections.Generic;

namespace Torvolio.PlugIns.Quantities
{
	/// <summary>
	/// Ordered list of the quantity kinds (QuantitiesVisibility) a visualizer can show; the order
	/// is the order of the kinds in the visibility tree.
	/// </summary>
	[Serializable]
	public class QuantitiesVisibilityCollList : IQuantitiesVisibilityList, IEnumerable
	{
		private readonly List<QuantitiesVisibility> items;

		public QuantitiesVisibilityCollList()
		{
			items = new List<QuantitiesVisibility>();
		}

		public QuantitiesVisibilityCollList(int capacity)
		{
			items = new List<QuantitiesVisibility>(capacity);
		}

		public int Count
		{
			get { return items.Count; }
		}

		public bool IsSynchronized
		{
			get { return false; }
		}

		public object SyncRoot
		{
			get { return this; }
		}

		public bool IsFixedSize
		{
			get { return false; }
		}

		public bool IsReadOnly
		{
			get { return false; }
		}

		public QuantitiesVisibility this[int index]
		{
			get { return items[index]; }
			set { items[index] = value; }
		}

		public int Add(QuantitiesVisibility value)
		{
			items.Add(value);
			return items.Count - 1;
		}

		public void AddRange(QuantitiesVisibilityCollList collection)
		{
			items.AddRange(collection.items);
		}

		public void Clear()
		{
			items.Clear();
		}

		public bool Contains(QuantitiesVisibility value)
		{
			return items.IndexOf(value) >= 0;
		}

		public int IndexOf(QuantitiesVisibility value)
		{
			// By reference, not through Equals: another entry of the same kind and flag is equal.
			for (int i = 0; i < items.Count; i++)
			{
				if (object.ReferenceEquals(items[i], value))
					return i;
			}
			return -1;
		}

		public void Insert(int index, QuantitiesVisibility value)
		{
			items.Insert(index, value);
		}

		public void Remove(QuantitiesVisibility value)
		{
			int index = IndexOf(value);
			if (index >= 0)
				items.RemoveAt(index);
		}

		public void RemoveAt(int index)
		{
			items.RemoveAt(index);
		}

		public void CopyTo(QuantitiesVisibility[] array, int arrayIndex)
		{
			items.CopyTo(array, arrayIndex);
		}

		/// <summary>
		/// A copy with copies of the items, so changing the Visible flags of one list leaves the
		/// other as it was.
		/// </summary>
		public QuantitiesVisibilityCollList Copy()
		{
			QuantitiesVisibilityCollList copy = new QuantitiesVisibilityCollList(items.Count);
			foreach (QuantitiesVisibility item in items)
				copy.items.Add((QuantitiesVisibility)item.Clone());
			return copy;
		}

		/// <summary>
		/// True if at least one kind is to be shown.
		/// </summary>
		public bool AnyItemVisible()
		{
			foreach (QuantitiesVisibility item in items)
			{
				if (item.Visible)
					return true;
			}
			return false;
		}

		/// <summary>
		/// Takes the Visible flag of each kind from the kind with the same VisibilityID and QuantitiesType in source;
		/// kinds that source does not hold keep their flag.
		/// </summary>
		public void CopyVisibleFlagsFrom(QuantitiesVisibilityCollList source)
		{
			if (source == null)
				return;
			foreach (QuantitiesVisibility item in items)
			{
				foreach (QuantitiesVisibility sourceItem in source.items)
				{
					// a floor's, ceiling's or foundation's area and volume share their ID
					if (item.VisibilityID == sourceItem.VisibilityID && item.QuantitiesType == sourceItem.QuantitiesType)
					{
						item.Visible = sourceItem.Visible;
						break;
					}
				}
			}
		}

		public IQuantitiesVisibilityEnumerator GetEnumerator()
		{
			return new Enumerator(this);
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return items.GetEnumerator();
		}

		private sealed class Enumerator : IQuantitiesVisibilityEnumerator
		{
			private readonly QuantitiesVisibilityCollList list;
			private int index = -1;

			public Enumerator(QuantitiesVisibilityCollList list)
			{
				this.list = list;
			}

			public QuantitiesVisibility Current
			{
				get { return list.items[index]; }
			}

			public bool MoveNext()
			{
				return ++index < list.items.Count;
			}

			public void Reset()
			{
				index = -1;
			}
		}
	}
}
