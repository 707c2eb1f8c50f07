/*
 * Holds DesignerObject components in CollectionBase's inner list and wraps that list with typed
 * calls and a typed enumerator. Reads cast each item back to DesignerObject, so the list should
 * hold nothing else.
 */
using System;
using System.Collections;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Typed list of DesignerObject components built on CollectionBase.
	/// </summary>
	public class DesignerObjectCollection : CollectionBase
	{
		/// <summary>
		/// Reading or writing below 0 or past Count-1 throws ArgumentOutOfRangeException.
		/// </summary>
		public DesignerObject this[int index]
		{
			get
			{
				return ((DesignerObject)List[index]);
			}
			set
			{
				List[index] = value;
			}
		}

		/// <summary>
		/// The returned index equals the count before adding; duplicates are kept.
		/// </summary>
		public int Add(DesignerObject value)
		{
			return List.Add(value);
		}

		public void AddRange(DesignerObject[] value)
		{
			for (int i = 0; i < value.Length; i++)
			{
				Add(value[i]);
			}
		}

		public void AddRange(DesignerObjectCollection value)
		{
			for (int i = 0; i < value.Count; i++)
			{
				Add(value[i]);
			}
		}

		public bool Contains(DesignerObject value)
		{
			return List.Contains(value);
		}

		public void CopyTo(DesignerObject[] array, int index)
		{
			List.CopyTo(array, index);
		}

		/// <summary>
		/// Returns -1 when the object is absent; matching uses Equals, which a Component leaves as
		/// reference identity.
		/// </summary>
		public int IndexOf(DesignerObject value)
		{
			return List.IndexOf(value);
		}

		/// <summary>
		/// An index equal to Count appends; a larger one throws.
		/// </summary>
		public void Insert(int index, DesignerObject value)
		{
			List.Insert(index, value);
		}

		/// <summary>
		/// Returns the typed enumerator so foreach yields DesignerObject without a cast. It wraps
		/// CollectionBase's enumerator, so changing the collection during enumeration makes
		/// MoveNext throw.
		/// </summary>
		public DesignerObjectEnumerator GetEnumerator()
		{
			return new DesignerObjectEnumerator(this);
		}

		/// <summary>
		/// Only the first occurrence is removed; a missing object throws ArgumentException.
		/// </summary>
		public void Remove(DesignerObject value)
		{
			List.Remove(value);
		}

		public class DesignerObjectEnumerator : System.Collections.IEnumerator
		{
			System.Collections.IEnumerator baseEnumerator;
			System.Collections.IEnumerable temp;

			public DesignerObjectEnumerator(DesignerObjectCollection mappings)
			{
				// Casting to IEnumerable picks CollectionBase's own enumerator rather than the
				// typed GetEnumerator, which avoids endless recursion.
				temp = (System.Collections.IEnumerable)(mappings);
				this.baseEnumerator = temp.GetEnumerator();
			}

			public DesignerObject Current
			{
				get
				{
					return (DesignerObject)(baseEnumerator.Current);
				}
			}

			object System.Collections.IEnumerator.Current
			{
				get
				{
					return baseEnumerator.Current;
				}
			}

			public bool MoveNext()
			{
				return baseEnumerator.MoveNext();
			}

			bool System.Collections.IEnumerator.MoveNext()
			{
				return baseEnumerator.MoveNext();
			}

			public void Reset()
			{
				baseEnumerator.Reset();
			}

			void System.Collections.IEnumerator.Reset()
			{
				baseEnumerator.Reset();
			}
		}
	}
}
