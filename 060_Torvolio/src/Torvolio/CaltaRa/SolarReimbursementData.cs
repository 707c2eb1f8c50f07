/*
 * Abstract description of a reimbursement schedule for a locale: a name, a comment and two lists
 * of doubles, levels and boundaries, read from and written to the global solar configuration. A
 * locale's data lives under its category's "Reimbursement" child, one subcategory per entry named
 * by the entry's identifier. The static helpers resolve a locale to a registered subclass type
 * through localDataTypes and create it with Activator, passing the subcategory name, so every
 * registered type needs a public constructor taking one string. Subclasses supply the locale, the
 * yearly reimbursement computation and the parameter control.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.Serialization;

using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;

using ICyCopyable = Torvolio.PrilaZo.ICopyable<Torvolio.CaltaRa.SolarReimbursementData>;
using CyBaseArgumentNullException = Torvolio.PrilaZo.BaseArgumentNullException;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// The 'SolarReimbursementData' class.
	/// </summary>
	[Serializable]
	public abstract class SolarReimbursementData : UniqueObject<string>, ICyCopyable
	{
	    private string name;
	    private string comment;
	    /// <summary>
	    /// Levels and boundaries are kept as separate lists; serialization writes as many
	    /// boundaries as there are levels.
	    /// </summary>
	    private List<double> levels;
	    private List<double> boundaries;
		
		/// <summary>
		/// Maps a locale name to the concrete subclass created for it; this class only reads
		/// entries and adds none.
		/// </summary>
		private static readonly Dictionary<string, Type> localDataTypes = new Dictionary<string, Type>(8);

		/// <summary>
		/// Serialization key pattern shared by levels and boundaries, with two-digit indices: 0
		/// gives Level00, 12 gives Level12.
		/// </summary>
		private const string LevelName = "Level{0:D2}";
		/// <summary>
		/// Upper bound of configuration keys read per list, and the basis of the boundary key
		/// offset in serialization.
		/// </summary>
		private const int MaxLevelValues = 16;

		#region Construction and destruction

		/// <summary>
		/// capacity only presizes the lists; both start empty.
		/// </summary>
		protected SolarReimbursementData(string identifier, int capacity) : base(identifier)
        {
            levels = new List<double>(capacity);
            boundaries = new List<double>(capacity);
        }

        protected SolarReimbursementData(SolarReimbursementData source) : base(source)
        {
            name = source.name;
            comment = source.comment;
            // New lists are built, so the copy does not share list instances with the source.
            levels = new List<double>(source.levels);
            boundaries = new List<double>(source.boundaries);
        }

        protected SolarReimbursementData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
            name = info.GetString("name");
            comment = info.GetString("comment");
            // levelCount also decides how many boundaries are read.
            int count = info.GetInt32("levelCount");
            // Levels
            levels = new List<double>(count);
            for (int i = 0; i < count; ++i)
            {
                levels.Add(info.GetDouble(string.Format(LevelName, i)));
            }

            // Boundaries
            boundaries = new List<double>(count);
            // Boundaries use the same key pattern, starting at index MaxLevelValues / 4 = 4, or at
            // the count when larger. With a count of 3, levels come from Level00 to Level02 and
            // boundaries from Level04 to Level06.
            int offset = Math.Max(MaxLevelValues / 4, count);
            for (int i = offset; i < count + offset; ++i)
            {
                boundaries.Add(info.GetDouble(string.Format(LevelName, i)));
            }
		}

		#endregion
		#region Methods

		/// <summary>
		/// Mirrors the deserializing constructor: the same keys, the same offset, and levels.Count
		/// used for both lists.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
            info.AddValue("name", name);
            info.AddValue("comment", comment);

            // Levels
            info.AddValue("levelCount", levels.Count);
            for (int i = 0; i < levels.Count; ++i)
            {
                info.AddValue(string.Format(LevelName, i), levels[i]);
            }

            // Boundaries
            int offset = Math.Max(MaxLevelValues / 4, levels.Count);
            // With 6 levels the offset is 6, so levels take Level00 to Level05 and boundaries
            // Level06 to Level11; with fewer than 4 levels the boundaries start at Level04.
            for (int i = offset; i < levels.Count + offset; ++i)
            {
                info.AddValue(string.Format(LevelName, i), boundaries[i - offset]);
            }
		}
		
		public virtual void CopyValuesTo(SolarReimbursementData destination)
		{
			if (destination == null)
			{
				throw new CyBaseArgumentNullException("destination");
			}

			if (destination == this)
			{
				return;
			}

			// An entry with a different identifier is ignored without error.
			if (!destination.Identifier.Equals(this.Identifier))
			{
			    return;
			}

			destination.name = name;
		    destination.comment = comment;
		    // Contents are copied into the destination's existing list instances, so references a
		    // caller took through Levels or Boundaries see the new values.
		    destination.levels.Clear();
		    foreach (double level in levels)
		    {
		        destination.levels.Add(level);
		    }
		    destination.boundaries.Clear();
		    foreach (double boundary in boundaries)
		    {
                destination.boundaries.Add(boundary);
		    }
		}

		public virtual void CopyValuesFrom(SolarReimbursementData source)
		{
			if (source == null)
			{
				throw new CyBaseArgumentNullException("source");
			}

			if (source == this)
			{
				return;
			}

			// Delegates to source.CopyValuesTo, so the identifier check applies here too and an
			// override of CopyValuesTo in the source's type is used.
			source.CopyValuesTo(this);
		}

		#endregion

	    #region Properties

	    public string Name
	    {
	        get
	        {
	            return name;
	        }

	        set
	        {
	            name = value;
	        }
	    }

	    public string Comment
	    {
	        get
	        {
	            return comment;
	        }

	        set
	        {
	            comment = value;
	        }
	    }

	    /// <summary>
	    /// The getter hands out the live list and the setter replaces the reference; nothing is
	    /// copied either way.
	    /// </summary>
	    public List<double> Levels
	    {
	        get
	        {
	            return levels;
	        }

	        set
	        {
	            levels = value;
	        }
	    }

	    public List<double> Boundaries
	    {
	        get
	        {
	            return boundaries;
	        }

	        set
	        {
	            boundaries = value;
	        }
	    }

        public abstract string Locale { get; set; }

        /// <summary>
        /// The shared registry itself is returned, so callers can add or change mappings through
        /// it.
        /// </summary>
        public static Dictionary<string, Type> LocalDataTypes
        {
            get
            {
                return localDataTypes;
            }
        }

	    public abstract double ComputeReimbursementPerYear(double sumPeakPower, double energyPerYear);

	    public abstract ISolarParamsControl CreateParamsControl();

        /// <summary>
        /// Returns false for a null category or when reading throws, after logging; Name and
        /// Comment default to empty strings, and both lists are cleared and refilled by Read.
        /// </summary>
        public virtual bool ReadFromConfig(CyConfigCategory configCategory)
        {
            if (configCategory == null)
                return false;

            try
            {
                // Read general data
                name = configCategory.GetValue<string>("Name", string.Empty);
                comment = configCategory.GetValue<string>("Comment", string.Empty);

                // Levels
                Read(configCategory, levels, "Level");

                // Boundaries
                Read(configCategory, boundaries, "Boundary");

                return true;
            }
            catch (Exception e)
            {
                PrilaZo.Logging.Log(this, e);
            }

            return false;
        }

	    /// <summary>
	    /// Writes to this object's own entry, named by its identifier, under the locale's
	    /// "Reimbursement" category. Name and comment are not written.
	    /// </summary>
	    public bool WriteToConfig()
	    {
	        try
	        {
	            // Each of the three lookups (locale, "Reimbursement", identifier) logs a message
	            // and returns false when it finds nothing; a "Reimbursement" category with no
	            // children counts as missing.
	            CyConfigCategory localeCategory = PrilaZo.GlobalConfig.SolarConfig.Categories[Locale];
	            if (localeCategory == null)
	            {
                    PrilaZo.Logging.Log(null, "No category found in 'solarConfig' for locale '" + Locale + "'");
	                return false;
	            }

	            CyConfigCategory reimbursementParentCategory = localeCategory.Categories["Reimbursement"];
	            if (reimbursementParentCategory == null || reimbursementParentCategory.Categories.Count == 0)
	            {
                    PrilaZo.Logging.Log(null, "No reimbursement data found in 'solarConfig' for locale '" + Locale + "'");
                    return false;
	            }

                // The entry is found by this object's Identifier, not by its name.
                CyConfigCategory reimbursementCategory = reimbursementParentCategory.Categories[Identifier];
                if (reimbursementCategory == null)
	            {
                    PrilaZo.Logging.Log(null, "No reimbursement item '" + Identifier + "' found in 'solarConfig' for locale '" + Locale + "'");
                    return false;
	            }

                // Level
                Write(reimbursementCategory, levels, "Level");

                // Boundary
                Write(reimbursementCategory, boundaries, "Boundary");

                // The result is whatever PersistChanges reports; an exception anywhere is logged
                // and gives false.
                return reimbursementCategory.Configuration.PersistChanges();
	        }
            catch (Exception e)
            {
                PrilaZo.Logging.Log(this, e);
            }

            return false;
        }
        
        public override string ToString()
        {
            return name;
        }

	    /// <summary>
	    /// Clears the combo box first, so when the locale category, its registered type in
	    /// localDataTypes or its reimbursement data is missing, the box is left empty.
	    /// </summary>
	    public static void InitializeComboBox(UniqueObjectComboBox<string> comboBox, string locale)
	    {
	        try
	        {
	            if (comboBox == null || PrilaZo.GlobalConfig.SolarConfig == null)
	                return;

	            comboBox.Items.Clear();
	            CyConfigCategory categoryLocale = PrilaZo.GlobalConfig.SolarConfig.Categories[locale];
                if (categoryLocale == null)
                {
                    PrilaZo.Logging.Log(null, "No category found in 'solarConfig' for locale '" + locale + "'");
                    return;
                }
	            Type localeType;
	            if (!localDataTypes.TryGetValue(locale, out localeType))
	            {
	                PrilaZo.Logging.Log(null, "No valid data type registered for locale '" + locale + "'");
                    return;
	            }

	            CyConfigCategory reimbursementCategory = categoryLocale.Categories["Reimbursement"];
	            if (reimbursementCategory == null || reimbursementCategory.Categories.Count == 0)
	            {
                    PrilaZo.Logging.Log(null, "No reimbursement data found in 'solarConfig' for locale '" + locale + "'");
                    return;
	            }

                foreach (CyConfigCategory configCategory in reimbursementCategory.Categories)
                {
                    // One instance of the registered type per subcategory, named by the
                    // subcategory; entries that cannot be created as SolarReimbursementData or
                    // fail to read are left out.
                    SolarReimbursementData reimbursement = Activator.CreateInstance(localeType, configCategory.ItemName) as SolarReimbursementData;
                    if (reimbursement != null && reimbursement.ReadFromConfig(configCategory))
                    {
                        comboBox.Items.Add(reimbursement);
                    }
                }
            }
            catch (Exception e)
            {
                PrilaZo.Logging.Log(null, e);
            }
	    }

	    /// <summary>
	    /// Returns null when the solar configuration, the locale's registered type or its
	    /// reimbursement entries are missing, or when reading fails.
	    /// </summary>
	    public static SolarReimbursementData CreateDefaultData(string preferredLocale)
	    {
            try
            {
                if (PrilaZo.GlobalConfig.SolarConfig == null)
                    return null;

                CyConfigCategory categoryLocale = PrilaZo.GlobalConfig.SolarConfig.Categories[preferredLocale];
                // An unknown preferred locale falls back to the first locale category, and the
                // registered type is then looked up by that category's name.
                if (categoryLocale == null && PrilaZo.GlobalConfig.SolarConfig.Categories.Count > 0)
                    categoryLocale = PrilaZo.GlobalConfig.SolarConfig.Categories[0];
                if (categoryLocale == null)
                {
                    PrilaZo.Logging.Log(null, "No category found in 'solarConfig' for locale '" + preferredLocale + "'");
                    return null;
                }

                Type localeType;
                if (!localDataTypes.TryGetValue(categoryLocale.ItemName, out localeType))
                {
                    PrilaZo.Logging.Log(null, "No valid data type registered for locale '" + categoryLocale.ItemName + "'");
                    return null;
                }

                CyConfigCategory reimbursementCategory = categoryLocale.Categories["Reimbursement"];
                if (reimbursementCategory == null || reimbursementCategory.Categories.Count == 0)
                {
                    PrilaZo.Logging.Log(null, "No reimbursement data found in 'solarConfig' for locale '" + categoryLocale.ItemName + "'");
                    return null;
                }

                // The first entry whose Default value is true wins; with none marked, the first
                // entry is used.
                CyConfigCategory defaultEntryCategory = null;
                foreach (CyConfigCategory configCategory in reimbursementCategory.Categories)
                {
                    if (configCategory.GetValue<bool>("Default", false))
                    {
                        defaultEntryCategory = configCategory;
                        break;
                    }
                }
                if (defaultEntryCategory == null)
                {
                    defaultEntryCategory = reimbursementCategory.Categories[0];
                }

                // A chosen entry that fails to read yields null; no other entry is tried.
                SolarReimbursementData reimbursement = Activator.CreateInstance(localeType, defaultEntryCategory.ItemName) as SolarReimbursementData;
                if (reimbursement != null && reimbursement.ReadFromConfig(defaultEntryCategory))
                {
                    return reimbursement;
                }
            }
            catch (Exception e)
            {
                PrilaZo.Logging.Log(null, e);
            }

            return null;
	    }

	    public static CyConfigCategory GetReimbursementCategory(string locale, string identifier)
	    {
            try
            {
                if (PrilaZo.GlobalConfig.SolarConfig == null)
                    return null;

                // Uses the same fallback to the first locale category as CreateDefaultData, so an
                // unknown locale can still return an entry of another locale.
                CyConfigCategory categoryLocale = PrilaZo.GlobalConfig.SolarConfig.Categories[locale];
                if (categoryLocale == null && PrilaZo.GlobalConfig.SolarConfig.Categories.Count > 0)
                    categoryLocale = PrilaZo.GlobalConfig.SolarConfig.Categories[0];
                if (categoryLocale == null)
                {
                    PrilaZo.Logging.Log(null, "No category found in 'solarConfig' for locale '" + locale + "'");
                    return null;
                }

                CyConfigCategory reimbursementCategory = categoryLocale.Categories["Reimbursement"];
                if (reimbursementCategory == null || reimbursementCategory.Categories.Count == 0)
                {
                    PrilaZo.Logging.Log(null, "No reimbursement data found in 'solarConfig' for locale '" + categoryLocale.ItemName + "'");
                    return null;
                }

                foreach (CyConfigCategory configCategory in reimbursementCategory.Categories)
                {
                    // Match is by exact string equality on the subcategory name; null is returned
                    // when nothing matches.
                    if (configCategory.ItemName == identifier)
                    {
                        return configCategory;
                    }
                }
            }
            catch (Exception e)
            {
                PrilaZo.Logging.Log(null, e);
            }

            return null;
	    }

	    /// <summary>
	    /// Reads keys without padding, such as Level0 and Boundary0, up to MaxLevelValues of them,
	    /// and stops at the first value near zero, which is also what a missing key yields. With
	    /// Level0 = 0.12, Level1 = 0.10 and no Level2, the list becomes 0.12, 0.10.
	    /// </summary>
	    private static void Read(CyConfigCategory configCategory, List<double> values, string appendix)
	    {
            // Level values
            values.Clear();
            for (int i = 0; i < MaxLevelValues; ++i)
            {
                double value = configCategory.GetValue<double>(string.Format("{0}{1}", appendix, i), 0);
                // A zero value therefore cannot sit in the middle of the list; it ends the list.
                if (CyMath.Util.NearZero(value))
                    break;
                values.Add(value);
            }
	    }

	    /// <summary>
	    /// Sets the keys 0 to Count - 1, then a zero at Count, so entries with higher indices
	    /// already in the configuration are not read back.
	    /// </summary>
	    private static void Write(CyConfigCategory configCategory, List<double> values, string appendix)
	    {
	        for(int i = 0; i < values.Count; ++i)
	        {
	            configCategory.SetValue(string.Format("{0}{1}", appendix, i), values[i]);
	        }
	        // With 16 values there is no slot left for the zero terminator, and Read stops at 16
	        // anyway.
	        if (values.Count < MaxLevelValues)
	            configCategory.SetValue(string.Format("{0}{1}", appendix, values.Count), 0.0);
	    }

	    #endregion
	}
}
