/*
 * Maps Type keys to string values in a List of TypeStringPair kept in the order they were added,
 * and finds keys by a linear scan in Search. Every member that writes calls CheckWritable first.
 * ReadOnly produces a flagged clone and leaves the source writable. Because the pairs are
 * immutable structs, the list holds its own copies, and changing a value means replacing the whole
 * pair.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// Names by type (the registered base object types of a category). The pairs keep the order they were added in; each key is held once.
	/// </summary>
	[Serializable]
	public class TypeStringDictionary : IEnumerable, ICloneable
	{
		/// <summary>
		/// The position of a pair in this list is the index that Add returns and that the int
		/// indexer, GetByIndex and GetKey read.
		/// </summary>
		private List<TypeStringPair> pairs = new List<TypeStringPair>();
		private bool isReadOnly;

		public TypeStringDictionary()
		{
		}

		public int Count
		{
			get { return this.pairs.Count; }
		}

		public bool IsReadOnly
		{
			get { return this.isReadOnly; }
		}

		public TypeStringPair this[int index]
		{
			get { return this.pairs[index]; }
		}

		public string this[Type key]
		{
			get
			{
				// A missing key gives null, the same as a key stored with a null name. A null key
				// throws ArgumentNullException from Search.
				int index = this.IndexOfKey(key);
				return index >= 0 ? this.pairs[index].Value : default(string);
			}
			set
			{
				this.CheckWritable();
				int index = this.IndexOfKey(key);
				if (index >= 0)
				{
					// The struct cannot be changed in place, so the entry is replaced by a new
					// pair at the same index, which keeps its position.
					this.pairs[index] = new TypeStringPair(key, value);
				}
				else
				{
					this.Add(key, value);
				}
			}
		}

		public ICollection Keys
		{
			get { return this.pairs.ConvertAll(p => p.Key).ToArray(); }
		}

		public ICollection Values
		{
			get { return this.pairs.ConvertAll(p => p.Value).ToArray(); }
		}

		/// <summary>
		/// Adds the pair at the end and gives its index; a key that is held already throws.
		/// </summary>
		public int Add(Type key, string value)
		{
			return this.Add(new TypeStringPair(key, value));
		}

		public int Add(TypeStringPair pair)
		{
			this.CheckWritable();
			if (this.Search(pair.Key) >= 0)
			{
				throw new ArgumentException("The key is held already.", "key");
			}
			this.pairs.Add(pair);
			return this.pairs.Count - 1;
		}

		public bool ContainsKey(Type key)
		{
			return this.Search(key) >= 0;
		}

		public bool ContainsValue(string value)
		{
			// object.Equals is used, so strings compare by ordinal content, and a null value
			// matches a pair whose value is null.
			return this.pairs.Exists(p => object.Equals(p.Value, value));
		}

		public int IndexOfValue(string value)
		{
			return this.pairs.FindIndex(p => object.Equals(p.Value, value));
		}

		public int IndexOfKey(Type key)
		{
			int index = this.Search(key);
			return index >= 0 ? index : -1;
		}

		public string GetByIndex(int index)
		{
			return this.pairs[index].Value;
		}

		public string GetByKey(Type key)
		{
			return this[key];
		}

		public Type GetKey(int index)
		{
			return this.pairs[index].Key;
		}

		public void Remove(Type key)
		{
			this.CheckWritable();
			int index = this.IndexOfKey(key);
			if (index >= 0)
			{
				this.pairs.RemoveAt(index);
			}
		}

		public void RemoveAt(int index)
		{
			this.CheckWritable();
			this.pairs.RemoveAt(index);
		}

		public void Clear()
		{
			this.CheckWritable();
			this.pairs.Clear();
		}

		public object Clone()
		{
			TypeStringDictionary clone = (TypeStringDictionary)this.MemberwiseClone();
			// Copying the list copies the struct pairs themselves, so a value set later in one
			// dictionary never shows in the other.
			clone.pairs = new List<TypeStringPair>(this.pairs);
			clone.isReadOnly = false;
			return clone;
		}

		public static TypeStringDictionary ReadOnly(TypeStringDictionary dictionary)
		{
			TypeStringDictionary readOnly = (TypeStringDictionary)dictionary.Clone();
			readOnly.isReadOnly = true;
			return readOnly;
		}

		public IEnumerator<TypeStringPair> GetEnumerator()
		{
			return this.pairs.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return this.GetEnumerator();
		}

		private int Search(Type key)
		{
			if (key == null)
			{
				throw new ArgumentNullException("key");
			}

			for (int i = 0; i < this.pairs.Count; i++)
			{
				// This matches the exact type only. A base class or interface of the key is not
				// found.
				if (this.pairs[i].Key == key)
				{
					return i;
				}
			}
			return -1;
		}

		private void CheckWritable()
		{
			if (this.isReadOnly)
			{
				throw new NotSupportedException("The dictionary is read-only.");
			}
		}
	}
}

