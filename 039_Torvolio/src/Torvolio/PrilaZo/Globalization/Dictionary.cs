using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Threading;

namespace Torvolio.PrilaZo.Globalization
{
    /// <summary>
    /// Grouping of types is based on GUIDs that are used as identifiers.
    /// </summary>
    [Serializable]
    public sealed class Dictionary
    {
        /// <summary>
        /// The dictionary is static only; the private constructor keeps it from being instantiated.
        /// </summary>
        private Dictionary() {}

        /// <summary>
        /// This holds the dictionary entries. The key is the group guid
        /// and the value is an entry list holding all entries that belong
        /// to the group. Why an entry list instead of single entry? Because
        /// the same concept can exist in multiple locales. On the other
        /// hand it is useful to know all entries of a certain group,
        /// independent of the locale.
        /// </summary>
        private static readonly DictionaryGuidEntryListMap m_entries = new DictionaryGuidEntryListMap();
        
        /// <summary>
        /// The val of the current culture
        /// </summary>
        private static int m_curCultureLCID = CultureInfo.CurrentCulture.LCID;

        /// <summary>
        /// This public property gets or sets the culture id that is used as
        /// default by this dictionary.
        /// </summary>
        public static int CurrentCultureLCID
        {
            get
            {
                return m_curCultureLCID;
            }
            set
            {
                m_curCultureLCID = value;
            }
        }

        /// <summary>
        /// A mutex that is used to prevent concurrent accesses of the
        /// dictionary.
        /// </summary>
        private static readonly Mutex m_mutex = new Mutex(false, "Ahhs&%rdRRd)(");

        /// <summary>
        /// Adds the passed dictionary entry into the dictionary.
        /// </summary>
        /// <param name="newEntry"></param>
        /// <exception cref="BaseArgumentNullException">Thrown if parameter is null</exception>
		public static void AddEntry(DictionaryEntry newEntry)
        {
            if (newEntry == null)
            {
                throw new BaseArgumentNullException("newEntry");
            }

            try
            {
                // An infinite wait only returns false if it is interrupted; the finally block
                // still calls ReleaseMutex on that path.
                if (!m_mutex.WaitOne(-1, false))
                {
                    return;
                }

                // Repository empty?
                if (m_entries.Count == 0)
                {
                    DictionaryEntryList newList = new DictionaryEntryList();
                    newList.Add(newEntry);
                    m_entries.Add(newEntry.EntryGuid, newList);
                    return;
                }

                // Has the group an entry? If not, simply add a new element.
                DictionaryEntryList entryGroup;
                if (m_entries.TryGetValue(newEntry.EntryGuid, out entryGroup))
                {
                    // A key may map to a null list; the group is rebuilt here, but Add with a key
                    // that already exists throws an ArgumentException.
                    if (entryGroup == null)
                    {
                        entryGroup = new DictionaryEntryList();
                        entryGroup.Add(newEntry);
                        m_entries.Add(newEntry.EntryGuid, entryGroup);
                        return;
                    }

                    DictionaryEntry locEntry = null;
                    foreach (DictionaryEntry entry in entryGroup)
                    {
                        if (entry != null)
                        {
                            // Entries are matched by group guid and LCID together, so one group
                            // holds at most one entry per locale.
                            if (entry.EntryGuid.CompareTo(newEntry.EntryGuid) == 0 &&
                                entry.EntryCultureLCID == newEntry.EntryCultureLCID)
                            {
                                locEntry = entry;
                                break;
                            }
                        }
                    }

                    // Add
                    if (locEntry == null)
                    {
                        entryGroup.Add(newEntry);
                        return;
                    }

                    // Replace
                    locEntry.EntryValue = newEntry.EntryValue;
                }
                else
                {
                    // No entry found for group, create a new dictionary entry list and add entry
                    entryGroup = new DictionaryEntryList();
                    entryGroup.Add(newEntry);
                    m_entries.Add(newEntry.EntryGuid, entryGroup);
                }
            }
            finally
            {
                m_mutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Shortcut above. Please also refer to the corresponding 
        /// DictionaryEntry constructor which is called from here.
        /// </summary>
        /// <param name="entryGuid"></param>
        /// <param name="entryValue"></param>
        /// <param name="entryCultureLCID"></param>
		public static void AddEntry(Guid entryGuid, string entryValue, int entryCultureLCID)
		{
			// A null value is stored as it is by this constructor; only the EntryValue setter
			// rejects null.
			AddEntry(new DictionaryEntry(entryGuid, entryValue, entryCultureLCID));
		}

        /// <summary>
        /// Shortcut above AddEntry. Uses default culture LCID
        /// </summary>
        /// <param name="entryGuid"></param>
        /// <param name="entryValue"></param>
		public static void AddEntry(Guid entryGuid, string entryValue)
		{
			// Uses the dictionary's default LCID at the time of the call.
			AddEntry(new DictionaryEntry(entryGuid, entryValue, m_curCultureLCID));
		}

        /// <summary>
        /// Replaces the value of an entry in the dictionary. The entry is addressed by
        /// the passed newEntry parameter. The group guid and the locale provided in the 
        /// newEntry parameter are used to address the existing entry in the dictionary.
        /// The entry value of the already existing entry in the dictionary is updated
        /// by the value from the newEntry parameter. If the entry could not be found
        /// in the dictionary, the function simply returns.
        /// </summary>
        /// <param name="newEntry"></param>
        /// <exception cref="BaseArgumentNullException">Thrown when the newEntry parameter is null</exception>
		public static void ReplaceEntry(DictionaryEntry newEntry)
        {
            if (newEntry == null)
            {
                throw new BaseArgumentNullException("newEntry");
            }

            try
            {
                // Replace never adds; an unknown guid or locale leaves the dictionary unchanged.
                if (!m_mutex.WaitOne(-1, false))
                {
                    return;
                }

                // Repository empty? Simply return.
                if (m_entries.Count == 0)
                {
                    return;
                }

                // Search for the entry
                DictionaryEntryList   entryGroup;
                if (m_entries.TryGetValue(newEntry.EntryGuid, out entryGroup) &&
                    entryGroup != null)
                {
                    DictionaryEntry locEntry = null;
                    foreach (DictionaryEntry entry in entryGroup)
                    {
                        if (entry != null)
                        {
                            if (entry.EntryGuid.CompareTo(newEntry.EntryGuid) == 0 &&
                                entry.EntryCultureLCID == newEntry.EntryCultureLCID)
                            {
                                locEntry = entry;
                                break;
                            }
                        }
                    }

                    // Found it? Update value
                    if (locEntry != null)
                    {
                        locEntry.EntryValue = newEntry.EntryValue;
                    }
                }
            }
            finally
            {
                m_mutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Shortcut above
        /// </summary>
        /// <param name="entryGuid"></param>
        /// <param name="entryValue"></param>
        /// <param name="entryCultureLCID"></param>
		public static void ReplaceEntry(Guid entryGuid, string entryValue, int entryCultureLCID)
		{
			ReplaceEntry(new DictionaryEntry(entryGuid, entryValue, entryCultureLCID));
		}

        /// <summary>
        /// Shortcut above
        /// </summary>
        /// <param name="entryGuid"></param>
        /// <param name="entryValue"></param>
		public static void ReplaceEntry(Guid entryGuid, string entryValue)
		{
			ReplaceEntry(new DictionaryEntry(entryGuid, entryValue, m_curCultureLCID));
		}

		/// <summary>
        /// Removes the entry provided by the removeEntry parameter from the repository
		/// </summary>
        /// <param name="removeEntry">Entry to remove. The locale of the entry MUST be correct</param>
        /// <exception cref="BaseArgumentNullException">Thrown when the removeEntry parameter is null</exception>
		public static void RemoveEntry(DictionaryEntry removeEntry)
        {
            if (removeEntry == null)
            {
                throw new BaseArgumentNullException("removeEntry");
            }

            try
            {
                if (!m_mutex.WaitOne(-1, false))
                {
                    return;
                }

                // Search entry
                DictionaryEntryList   entryGroup;
                if (m_entries.TryGetValue(removeEntry.EntryGuid, out entryGroup) &&
                    entryGroup != null)
                {
                    DictionaryEntry locEntry = null;
                    foreach(DictionaryEntry entry in entryGroup)
                    {
                        if (entry != null)
                        {
                            if (entry.EntryGuid.CompareTo(removeEntry.EntryGuid) == 0 &&
                                entry.EntryCultureLCID == removeEntry.EntryCultureLCID)
                            {
                                locEntry = entry;
                                break;
                            }
                        }
                    }

                    // Found it? Remove it
                    if (locEntry != null)
                    {
                        // A group left with no entries is dropped, so an existing key normally
                        // means at least one entry.
                        entryGroup.Remove(locEntry);
                        // If group is now empty, remove group from dictionary
                        if (entryGroup.Count == 0)
                        {
                            m_entries.Remove(locEntry.EntryGuid);
                        }
                    }
                }
            }
            finally
            {
                m_mutex.ReleaseMutex();
            }
        }

		/// <summary>
		/// Shortcut above
		/// </summary>
		/// <param name="entryGuid"></param>
		/// <param name="entryCultureLCID"></param>
		public static void RemoveEntry(Guid entryGuid, int entryCultureLCID)
		{
			// Only guid and LCID are used for the match; the empty value is never stored.
			RemoveEntry(new DictionaryEntry(entryGuid, "", entryCultureLCID));
		}

        /// <summary>
        /// Shortcut above
        /// </summary>
        /// <param name="entryGuid"></param>
		public static void RemoveEntry(Guid entryGuid)
		{
			RemoveEntry(new DictionaryEntry(entryGuid, "", m_curCultureLCID));
		}

        /// <summary>
        /// Removes all entries (also all locales of the entry) that belong to the 
        /// provided entry group guid.
        /// </summary>
        /// <param name="entryGuid">Group id of entries that are to be removed</param>
		public static void RemoveEntries(Guid entryGuid)
        {
            try
            {
                if (!m_mutex.WaitOne(-1, false))
                {
                    return;
                }
                // Removing a guid that is not present does nothing.
                m_entries.Remove(entryGuid);
            }
            finally
            {
                m_mutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Removes all entries that use the provided locale
        /// independent of the group the entries belong to.
        /// </summary>
        /// <param name="entryCultureLCID">Locale of entries to be removed</param>
		public static void RemoveEntries(int entryCultureLCID)
        {
            try
            {
                if (!m_mutex.WaitOne(-1, false))
                {
                    return;
                }

                // Keys of a SortedDictionary is never null, so this check never returns early.
                var groupKeys = m_entries.Keys;
                if (groupKeys == null)
                {
                    return;
                }

                // Snapshot keys first because we modify the dictionary while iterating.
                List<Guid> keysSnapshot = new List<Guid>();
                foreach (Guid key in groupKeys)
                {
                    keysSnapshot.Add(key);
                }

                // Removal works on the snapshot because changing the map while enumerating its
                // live key collection would throw.
                for (int i = keysSnapshot.Count - 1; i >= 0; i--)
                {
                    Guid groupKey = keysSnapshot[i];
                    DictionaryEntryList entryGroup;
                    if (m_entries.TryGetValue(groupKey, out entryGroup) && entryGroup != null)
                    {
                        // Walking backwards keeps the lower indices valid after RemoveAt.
                        for (int j = entryGroup.Count - 1; j >= 0; j--)
                        {
                            // A null entry in the group would throw here, unlike the null checks
                            // used in the other lookups.
                            if (entryGroup[j].EntryCultureLCID == entryCultureLCID)
                            {
                                entryGroup.RemoveAt(j);
                            }
                        }
                        // If the group is now empty, remove it from the dictionary
                        if (entryGroup.Count == 0)
                        {
                            m_entries.Remove(groupKey);
                        }
                    }
                }
            }
            finally
            {
                m_mutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Retrieves an entry value for the provided address (group guid and locale)
        /// from the repository. If no entry exists for the locale, the entry of
        /// the invariant culture is used. If the entry could not be found
        /// in the dictionary, the function returns an empty string.
        /// </summary>
        /// <param name="entryGuid">Group guid of the entry</param>
        /// <param name="entryCultureLCID">Locale of the entry</param>
        /// <returns>Resulting entry value or an empty string</returns>
		public static string GetEntry(Guid entryGuid, int entryCultureLCID)
        {
            try
            {
                if (!m_mutex.WaitOne(-1, false))
                {
                    // Returns null only if the wait fails, which differs from the empty string
                    // returned when nothing is found.
                    return(null);
                }

                DictionaryEntryList entryGroup;
                if (m_entries.TryGetValue(entryGuid, out entryGroup) &&
                    entryGroup != null)
                {
                    DictionaryEntry locEntry = null;
                    foreach (DictionaryEntry entry in entryGroup)
                    {
                        if (entry != null)
                        {
                            if (entry.EntryGuid.CompareTo(entryGuid) == 0 &&
                                entry.EntryCultureLCID == entryCultureLCID)
                            {
                                locEntry = entry;
                                break;
                            }
                        }
                    }

                    // Found it?
                    if (locEntry != null)
                    {
                        return(locEntry.EntryValue);
                    }
                    else
                    {
                        // Fallback: when the requested locale is missing, the invariant culture
                        // entry of the same group is returned, for example an entry added with
                        // LCID 127.
                        foreach (DictionaryEntry entry in entryGroup)
                        {
                            if (entry != null)
                            {
                                if (entry.EntryGuid.CompareTo(entryGuid) == 0 &&
                                    entry.EntryCultureLCID == CultureInfo.InvariantCulture.LCID)
                                {
                                    return entry.EntryValue;
                                }
                            }
						}
					}
				}

				// Not found: Return an empty string
				return ("");
            }
            finally
            {
                m_mutex.ReleaseMutex();
            }
        }

		/// <summary>
		/// Shortcut above
		/// </summary>
		/// <param name="entryGuid"></param>
		public static string GetEntry(Guid entryGuid)
		{
			return(GetEntry(entryGuid, m_curCultureLCID));
		}

        /// <summary>
        /// Sets an entry in the repository. If the entry
        /// denoted by the parameters
        /// does not exist, a new one will be created and
        /// added to the repository. If such an entry 
        /// already exists in the repository, its value
        /// will simply be changed to the new value.
        /// </summary>
        /// <param name="entryValue">The value to be set</param>
        /// <param name="entryGuid">Group guid of the entry</param>
        /// <param name="entryCultureLCID">Locale of the entry</param>
		public static void SetEntry(Guid entryGuid, string entryValue, int entryCultureLCID)
		{
			// Add already replaces an existing value for the same guid and locale, so Set is just
			// Add under another name.
			AddEntry(entryGuid, entryValue, entryCultureLCID);
		}

		/// <summary>
		/// Shortcut above
		/// </summary>
		/// <param name="entryGuid"></param>
		/// <param name="entryValue"></param>
		public static void SetEntry(Guid entryGuid, string entryValue)
		{
			AddEntry(entryGuid, entryValue, m_curCultureLCID);
		}

        /// <summary>
        /// Gets all entries of the provided group from the dictionary. The 
        /// function returns an empty list if no entries have been found. The
        /// returned entries can be in differend locales. Separation of
        /// entries is up to the caller. It is guaranted that the 
        /// entries will be in the order they were added to the entry
        /// group.
        /// </summary>
        /// <param name="entryGuid">Group of entries</param>
        /// <returns>Query results. In any case the function returns a valid list reference</returns>
		public static DictionaryEntryList GetEntries(Guid entryGuid)
        {
            try
            {
                if (!m_mutex.WaitOne(-1, false))
                {
                    return (null);
                }

                // Search content
                DictionaryEntryList entryGroup;
                if (m_entries.TryGetValue(entryGuid, out entryGroup))
                {
                    if (entryGroup != null)
                    {
                        // This returns a copy of the internal list, so callers that change it
                        // do not change the dictionary.
                        DictionaryEntryList groupCopy = new DictionaryEntryList();
                        foreach (DictionaryEntry entry in entryGroup)
                        {
                            groupCopy.Add(entry);
                        }
                        return groupCopy;
                    }
                    return new DictionaryEntryList();
                }
                else
                {
                    // A fresh list each time, so changes by the caller never reach the dictionary.
                    return (new DictionaryEntryList());
                }
            }
            finally
            {
                m_mutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Gets all entries of the repository that match the specified locale.
        /// The function returns an empty list if no entries have been found.
        /// The returned entries can belong to differend groups. Separation of
        /// entries is up to the caller. It is guaranteed that the 
        /// entries will be in the order they were added to the entry
        /// group.
        /// </summary>
        /// <param name="entryCultureLCID">Locale of entries</param>
        /// <returns>Query results. In any case the function returns a valid list reference</returns>
		public static DictionaryEntryList GetEntries(int entryCultureLCID)
        {
            try
            {
                if (!m_mutex.WaitOne(-1, false))
                {
                    return (null);
                }

                // Entries are collected in guid order, because the map is sorted, and in insertion
                // order within each group.
                DictionaryEntryList localeGroup = new DictionaryEntryList();

                // Are there references registered?
                var groupValues = m_entries.Values;
                if (groupValues == null)
                {
                    // No, return empty locale group
                    return (localeGroup);
                }

                // Process each referenced entry
                foreach(DictionaryEntryList entryGroup in groupValues)
                {
                    if (entryGroup != null)
                    {
                        foreach (DictionaryEntry entry in entryGroup)
                        {
                            // Locale matches?
                            if (entry.EntryCultureLCID == entryCultureLCID)
                            {
                                // Yes, add entry to output group
                                localeGroup.Add(entry);
                            }
                        }
                    }
                }
                return (localeGroup);
            }
            finally
            {
                m_mutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Splits the provided entry list into multiple lists by the locale of
        /// the entries. The result of this function is an array of dictionary
        /// entry lists.
        /// </summary>
        /// <param name="sourceList">Unsorted list of dictionary entries</param>
        /// <returns>An array of dictionary entry lists or null</returns>
        /// <exception cref="BaseArgumentNullException">Thrown when the sourceList is null</exception>
        public static DictionaryEntryList[] SplitListByLocale(DictionaryEntryList sourceList)
        {
            if (sourceList == null)
            {
                throw new BaseArgumentNullException("sourceList");
            }

            // The mutex is taken even though only the passed list is read.
            try
            {
                if (!m_mutex.WaitOne(-1, false))
                {
                    return( null );
                }

                // Check if list is empty
                if (sourceList.Count == 0)
                {
                    // An empty source gives null rather than an empty array.
                    return( null );
                }

                // Allocate buffer to store the number of locale hits
                // There cannot be more locales than there are entries in the
                // source list
                int[]   localeHits = new int[sourceList.Count];

                // Count hits
                int     levelBufSize = 0;
                foreach (DictionaryEntry entry in sourceList)
                {
                    if (entry != null)
                    {
                        bool    found = false;
                        for (int i=0; i<levelBufSize; i++)
                        {
                            if (localeHits[i] == entry.EntryCultureLCID)
                            {
                                found = true;
                                break;
                            }
                        }
                        if (!found)
                        {
                            localeHits[levelBufSize] = entry.EntryCultureLCID;
                            levelBufSize++;
                        }
                    }
                }

                // Allocate a list of entry list items
                DictionaryEntryList[]    	outPutTable = new DictionaryEntryList[levelBufSize];

                // Locale hits will be used now as index
                // for the outPut table.

                // Add all entries to the output table, which assigns entries
                // by their locale
                foreach (DictionaryEntry entry in sourceList)
                {
                    if (entry != null)
                    {
                        for (int i=0; i<levelBufSize; i++)
                        {
                            if (localeHits[i] == entry.EntryCultureLCID)
                            {
                                if (outPutTable[i] == null)
                                {
                                    outPutTable[i] = new DictionaryEntryList();
                                }
                                outPutTable[i].Add(entry);
                                break;
                            }
                        }
                    }
                }

                return( outPutTable );
            }
            finally
            {
                m_mutex.ReleaseMutex();
            }
        }
    }//end of Dictionary class
}
