/*
 * A list of NcAttribute looked up by name without regard to case. Set overwrites the first entry
 * with a matching name or appends a new one. The SetValue overloads store values as text via
 * ToString, and the GetValue overloads find the entry by name and parse its text back. GetValue
 * returns false, leaving the ref argument untouched, when the name is missing or the text is null.
 * Add and Insert do not check for duplicate names, so Find and Set only see the first match.
 */
using System;
using System.Collections;

namespace Torvolio.CyNcStruct
{
	/// <summary>
	/// Summary description for NcAttributeCollection.
	/// </summary>
	[Serializable]
	public class NcAttributeCollection : CollectionBase
		{
		public NcAttributeCollection()
			{
			}

		public NcAttributeCollection Clone()
			{
			NcAttributeCollection clone = new NcAttributeCollection();
			// Each attribute is cloned, so changing the copy's entries leaves the originals
			// unchanged.
			foreach (NcAttribute att in this)
				{
				clone.Add(att.Clone());
				}

			return clone;
			}

		public void SetCapacity(int n)
			{
			// ArrayList rejects a capacity below the current Count with
			// ArgumentOutOfRangeException.
			InnerList.Capacity = n;
			}

		public int Add(NcAttribute obj)
			{
			return List.Add(obj);
			}

		public void CopyValuesFrom(NcAttributeCollection attCol)
			{
			// Existing entries are dropped rather than merged, and the new entries are copies of
			// attCol's entries.
			List.Clear();
			foreach (NcAttribute att in attCol)
				{
				Add(att.Clone());
				}
			}

		/// <summary>
		/// Set overwrites existing entry or creates a new entry
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public NcAttribute Set(NcAttribute obj)
			{
			foreach (NcAttribute att in this)
				{
				// The compare ignores case, so "Material" matches "MATERIAL". The stored name is
				// kept, and only the value and compare flag are overwritten.
				if (String.Compare(att.mName, obj.mName, true) == 0)
					{
					// overwrite found entry
					att.mVal = obj.mVal;
					att.mIsForCompare = obj.mIsForCompare;
					// Returns the existing entry, not obj, so callers must use the return value to
					// reach the stored instance.
					return att;
					}
				}

			// create new one
			Add(obj);
			// With no match, the caller's own object becomes the stored entry.
			return obj;
			}

		public void SetValue(String name, double val, bool isForCompare)
			{
			// double.ToString and Double.Parse in GetValue both use the current culture, so values
			// read back correctly under the same culture.
			Set(new NcAttribute(name, val.ToString(), isForCompare));
			}

		public void SetValue(String name, int val, bool isForCompare)
			{
			Set(new NcAttribute(name, val.ToString(), isForCompare));
			}

		public void SetValue(String name, bool val, bool isForCompare)
			{
			// bool.ToString gives "True" or "False", which Boolean.Parse accepts.
			Set(new NcAttribute(name, val.ToString(), isForCompare));
			}

		public void SetValue(String name, String val, bool isForCompare)
			{
			Set(new NcAttribute(name, val, isForCompare));
			}

		public bool GetValue(String name, ref double value)
			{
			NcAttribute att = Find(name);
			if (att == null || att.mVal == null)
				{
				return false;
				}

			// Parse throws a FormatException if the stored text is not a number, for example text
			// stored through the string overload.
			value = Double.Parse(att.mVal);
			return true;
			}

		public bool GetValue(String name, ref int value)
			{
			NcAttribute att = Find(name);
			if (att == null || att.mVal == null)
				{
				return false;
				}

			value = Int32.Parse(att.mVal);
			return true;
			}

		public bool GetValue(String name, ref bool value)
			{
			NcAttribute att = Find(name);
			if (att == null || att.mVal == null)
				{
				return false;
				}

			value = Boolean.Parse(att.mVal);
			return true;
			}

		public bool GetValue(String name, ref String value)
			{
			NcAttribute att = Find(name);
			if (att == null || att.mVal == null)
				{
				return false;
				}

			value = att.mVal;
			return true;
			}

		/// <summary>
		/// Also returns the entry's compare flag, which Set can change along with the value.
		/// </summary>
		public bool GetValue(String name, ref String value, ref bool isForCompare)
			{
			NcAttribute att = Find(name);
			if (att == null || att.mVal == null)
				{
				return false;
				}

			value = att.mVal;
			isForCompare = att.mIsForCompare;
			return true;
			}

		public int IndexOf(NcAttribute obj)
			{
			return List.IndexOf(obj);
			}

		public void Remove(NcAttribute obj)
			{
			List.Remove(obj);
			}

		public void Insert(NcAttribute obj, int iPos)
			{
			List.Insert(iPos, obj);
			}

		public NcAttribute this[int i]
			{
			get
				{
				return (NcAttribute)List[i];
				}
			set
				{
				List[i] = value;
				}
			}

		/// <summary>
		/// Search entry in array for entry and gives back this or NULL
		/// uses NO case sensitive string compare
		/// </summary>
		/// <param name="name"></param>
		/// <returns></returns>
		public NcAttribute Find(String name)
			{

			foreach (NcAttribute att in this)
				{
				if (String.Compare(att.mName, name, true) == 0)
					{
					return att;
					}
				}
			// Returns null when no name matches, including on an empty collection.
			return null;
			}
		}
}
