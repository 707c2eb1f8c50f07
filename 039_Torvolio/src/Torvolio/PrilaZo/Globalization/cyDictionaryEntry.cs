using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;

namespace Torvolio.PrilaZo.Globalization
{
    /// <summary>
    /// Each dictionary entry consists of a group guid, a value,
    /// and a locale that was used to enter the value.
    /// Here is also the comparison logic for entries included.
    /// </summary>
    [Serializable]
	public sealed class DictionaryEntry : IComparable, IComparer
	{
		/// <summary>
		/// Field defaults apply to the parameterless constructor used for serialization: a new
		/// random guid and the current culture.
		/// </summary>
		private Guid	m_entryGuid = Guid.NewGuid();
		private string	m_entryValue = "";
		private int		m_entryCultureLCID = CultureInfo.CurrentCulture.LCID;

        /// <summary>
        /// Default constructor. Only used for (de-)serialization
        /// </summary>
        public DictionaryEntry()
		{
		}

        /// <summary>
        /// A copy constructor.
        /// </summary>
        /// <param name="sourceEntry">The DictionaryEntry to be copied</param>
        /// <exception cref="BaseArgumentNullException">Thrown when the sourceEntry parameter is null</exception>
        public DictionaryEntry(DictionaryEntry sourceEntry)
        {
            if (sourceEntry == null)
            {
                throw new BaseArgumentNullException("sourceEntry");
            }
			            
            m_entryGuid = sourceEntry.m_entryGuid;
            m_entryValue = sourceEntry.m_entryValue;
            m_entryCultureLCID = sourceEntry.m_entryCultureLCID;
        }

        /// <summary>
        /// Creates an entry
        /// </summary>
        /// <param name="newEntryGuid">Group guid of entry. This guid identifies the entry together with the culture settings.</param>
        /// <param name="newEntryValue">Entry value</param>
        /// <param name="newEntryCultureLCID">Culture settings (LCID)</param>
        public DictionaryEntry(Guid newEntryGuid, string newEntryValue, int newEntryCultureLCID)
        {
            m_entryGuid = newEntryGuid;
            // No null check here, unlike the EntryValue setter.
            m_entryValue = newEntryValue;
            m_entryCultureLCID = newEntryCultureLCID;
        }

        /// <summary>
        /// Property for the entry group guid
        /// </summary>
        public Guid EntryGuid
        {
            get
            {
                return (m_entryGuid);
            }
            set
            {
                m_entryGuid = value;
            }
        }

        /// <summary>
        /// Property for the entry value
        /// </summary>
        public string EntryValue
        {
            get
            {
                return (m_entryValue);
            }
            set
            {
                if (value == null)
                {
                    throw new BaseArgumentNullException("value");
                }
                m_entryValue = value;
            }
        }

        /// <summary>
        /// Property for the locale that was used to enter the value
        /// </summary>
        public int EntryCultureLCID
        {
            get
            {
                return (m_entryCultureLCID);
            }
            set
            {
                m_entryCultureLCID = value;
            }
        }

        /// <summary>
        /// Compares this entry with another one by group guid and then by locale
        /// </summary>
        /// <param name="obj"></param>
        /// <returns>-1: Less than; 0: Equals; +1: Greater than</returns>
        /// <exception cref="BaseArgumentNullException">Thrown when the obj parameter is null</exception>
        /// <exception cref="BaseArgumentException">Thrown when the obj parameter is not a DictionaryEntry</exception>
        public int CompareTo(object obj)
        {
            if (obj == null)
            {
                throw new BaseArgumentNullException("obj");
            }

            if ((obj is DictionaryEntry) == false)
            {
                throw new BaseArgumentException("obj is not a DictionaryEntry!");
            }

            DictionaryEntry compareEntry = (DictionaryEntry)obj;
            // The guid decides first; the LCID only breaks ties within one group.
            int compareGuidRes = this.m_entryGuid.CompareTo(compareEntry.m_entryGuid);
            if (compareGuidRes != 0)
            {
                return (compareGuidRes);
            }

            if (this.m_entryCultureLCID < compareEntry.m_entryCultureLCID)
            {
                return (-1);
            }

            if (this.m_entryCultureLCID > compareEntry.m_entryCultureLCID)
            {
                return (1);
            }

            return (0);
        }

        /// <summary>
        /// Compares the two object. In fact it just calls CompareTo of the first object.
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public int Compare(object x, object y)
        {
            if (x == null)
            {
                throw new BaseArgumentNullException("x");
            }

            if ((x is DictionaryEntry) == false)
            {
                throw new BaseArgumentException("x is not a DictionaryEntry!");
            }

            DictionaryEntry firstEntry = (x as DictionaryEntry);
            int compareResult = firstEntry.CompareTo(y);
            return (compareResult);
        }
	}//end of DictionaryEntry class
    
    /// <summary>
    /// Type definition for a dictionary entry list
    /// </summary>
	public class DictionaryEntryList : List<DictionaryEntry>
	{
        public DictionaryEntryList() : base()
		{

		}
	}
    
    /// <summary>
    /// Type definition for a map holding guids/dictionary entry associations
    /// </summary>
	public class DictionaryGuidEntryListMap : SortedDictionary<Guid, DictionaryEntryList>
	{
        public DictionaryGuidEntryListMap() : base()
        {
        }
    }
}
