/*
 * Keeps objects under string keys in a List of StringObjectPair, in the order they were added, and
 * finds keys by a linear ordinal scan in Search, so each lookup takes time in proportion to Count.
 * Every member that writes calls CheckWritable first. The only way to get a read-only dictionary
 * is the static ReadOnly, which clones the dictionary and then sets the flag on the clone.
 * Position-based and key-based access read the same list, so a key's index stays the same until an
 * earlier pair is removed.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// Objects by name. The pairs keep the order they were added in; each key is held once.
	/// </summary>
	[Serializable]
	public class StringObjectDictionary : IEnumerable, ICloneable
	{
		/// <summary>
		/// The position of a pair in this list is the index that Add returns and that the int
		/// indexer, GetByIndex and GetKey read.
		/// </summary>
		private List<StringObjectPair> pairs = new List<StringObjectPair>();
		private bool isReadOnly;

		public StringObjectDictionary()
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

		public StringObjectPair this[int index]
		{
			get { return this.pairs[index]; }
		}

		public object this[string key]
		{
			get
			{
				// A missing key gives null, which looks the same as a key whose value is null. A
				// null key throws ArgumentNullException from Search.
				int index = this.IndexOfKey(key);
				return index >= 0 ? this.pairs[index].Value : default(object);
			}
			set
			{
				this.CheckWritable();
				// An existing key keeps its position and only its value changes. A new key is
				// appended through Add, which repeats the duplicate check.
				int index = this.IndexOfKey(key);
				if (index >= 0)
				{
					this.pairs[index].Value = value;
				}
				else
				{
					this.Add(key, value);
				}
			}
		}

		public ICollection Keys
		{
			// These are snapshot arrays, so pairs added or removed later do not show in them.
			get { return this.pairs.ConvertAll(p => p.Key).ToArray(); }
		}

		public ObjectCollList Values
		{
			get { return new ObjectCollList(this.pairs.ConvertAll(p => p.Value).ToArray()); }
		}

		/// <summary>
		/// Adds the pair at the end and gives its index; a key that is held already throws.
		/// </summary>
		public int Add(string key, object value)
		{
			return this.Add(new StringObjectPair(key, value));
		}

		public int Add(StringObjectPair pair)
		{
			this.CheckWritable();
			if (this.Search(pair.Key) >= 0)
			{
				throw new ArgumentException("The key is held already.", "key");
			}
			this.pairs.Add(pair);
			return this.pairs.Count - 1;
		}

		public bool ContainsKey(string key)
		{
			return this.Search(key) >= 0;
		}

		public bool ContainsValue(object value)
		{
			// object.Equals is used, so a null value matches a pair whose value is null, and other
			// values compare by their own Equals.
			return this.pairs.Exists(p => object.Equals(p.Value, value));
		}

		public int IndexOfValue(object value)
		{
			return this.pairs.FindIndex(p => object.Equals(p.Value, value));
		}

		public int IndexOfKey(string key)
		{
			int index = this.Search(key);
			return index >= 0 ? index : -1;
		}

		public object GetByIndex(int index)
		{
			return this.pairs[index].Value;
		}

		public object GetByKey(string key)
		{
			return this[key];
		}

		public string GetKey(int index)
		{
			return this.pairs[index].Key;
		}

		public void Remove(string key)
		{
			this.CheckWritable();
			int index = this.IndexOfKey(key);
			if (index >= 0)
			{
				this.pairs.RemoveAt(index);
			}
		}

		public void Remove(StringObjectPair pair)
		{
			this.CheckWritable();
			// StringObjectPair does not override Equals, so this removes only that same pair
			// instance. A different pair with an equal key and value stays.
			this.pairs.Remove(pair);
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
			StringObjectDictionary clone = (StringObjectDictionary)this.MemberwiseClone();
			// The clone gets a new list, but it holds the same pair objects. Setting a value for
			// an existing key through either dictionary's indexer changes the shared pair, so both
			// dictionaries see the new value.
			clone.pairs = new List<StringObjectPair>(this.pairs);
			clone.isReadOnly = false;
			return clone;
		}

		public static StringObjectDictionary ReadOnly(StringObjectDictionary dictionary)
		{
			StringObjectDictionary readOnly = (StringObjectDictionary)dictionary.Clone();
			readOnly.isReadOnly = true;
			return readOnly;
		}

		public IEnumerator<StringObjectPair> GetEnumerator()
		{
			return this.pairs.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return this.GetEnumerator();
		}

		/// <summary>
		/// The comparison is ordinal and case-sensitive, so "Key" and "key" are two separate
		/// entries. The method returns the index of the first match, or -1.
		/// </summary>
		private int Search(string key)
		{
			if (key == null)
			{
				throw new ArgumentNullException("key");
			}

			for (int i = 0; i < this.pairs.Count; i++)
			{
				if (string.Equals(this.pairs[i].Key, key, StringComparison.Ordinal))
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

