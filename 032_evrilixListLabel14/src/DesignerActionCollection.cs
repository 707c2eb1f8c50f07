/*
 * Stores DesignerAction components in CollectionBase's inner list, with typed members that forward
 * to it and a typed enumerator for foreach. Items are cast back on the way out, so reads expect
 * each stored item to be a DesignerAction.
 */
using System;
using System.Collections;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Typed list of DesignerAction components built on CollectionBase.
	/// </summary>
	public class DesignerActionCollection : CollectionBase
	{
		/// <summary>
		/// An index outside 0 to Count-1 throws ArgumentOutOfRangeException from the inner list.
		/// </summary>
		public DesignerAction this[int index]
		{
			get
			{
				return ((DesignerAction)List[index]);
			}
			set
			{
				List[index] = value;
			}
		}

		/// <summary>
		/// Returns the new item's index, which is the count before the call; the same action may be
		/// added twice.
		/// </summary>
		public int Add(DesignerAction value)
		{
			return List.Add(value);
		}

		public void AddRange(DesignerAction[] value)
		{
			for (int i = 0; i < value.Length; i++)
			{
				Add(value[i]);
			}
		}

		public void AddRange(DesignerActionCollection value)
		{
			for (int i = 0; i < value.Count; i++)
			{
				Add(value[i]);
			}
		}

		/// <summary>
		/// Contains, IndexOf and Remove match by Equals, which for a Component is reference
		/// identity.
		/// </summary>
		public bool Contains(DesignerAction value)
		{
			return List.Contains(value);
		}

		public void CopyTo(DesignerAction[] array, int index)
		{
			List.CopyTo(array, index);
		}

		public int IndexOf(DesignerAction value)
		{
			return List.IndexOf(value);
		}

		public void Insert(int index, DesignerAction value)
		{
			List.Insert(index, value);
		}

		/// <summary>
		/// Returns the typed enumerator so foreach yields DesignerAction without a cast. It wraps
		/// CollectionBase's enumerator, so changing the collection during enumeration makes
		/// MoveNext throw.
		/// </summary>
		public DesignerActionEnumerator GetEnumerator()
		{
			return new DesignerActionEnumerator(this);
		}

		/// <summary>
		/// Removes the first match only; an action not in the list makes CollectionBase throw
		/// ArgumentException.
		/// </summary>
		public void Remove(DesignerAction value)
		{
			List.Remove(value);
		}

		public class DesignerActionEnumerator : System.Collections.IEnumerator
		{
			System.Collections.IEnumerator baseEnumerator;
			System.Collections.IEnumerable temp;

			public DesignerActionEnumerator(DesignerActionCollection mappings)
			{
				// The cast reaches CollectionBase's untyped GetEnumerator, not the typed one, so
				// construction does not recurse.
				temp = (System.Collections.IEnumerable)(mappings);
				this.baseEnumerator = temp.GetEnumerator();
			}

			public DesignerAction Current
			{
				get
				{
					return (DesignerAction)(baseEnumerator.Current);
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
