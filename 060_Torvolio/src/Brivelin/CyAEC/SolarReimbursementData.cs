using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Security;
using System.Security.Permissions;
using Brivelin.CyGUI.Controls;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;

namespace Brivelin.CyAEC
{
	/// <summary>
	/// Representation of the configuration within "solarConfig.xml"
	/// </summary>
	[Serializable]
	public abstract class SolarReimbursementData : UniqueObject<string>, ICopyable<SolarReimbursementData>
	{
		#region Abstract Methods

		/// <summary> <metadata locale="de-DE">Vergütungsregelung</metadata> </summary> <remarks>Vergütungsregelung</remarks>
		public abstract string Locale { get; set; }

		/// <summary>
		/// Computes the reimbursement per year in k€ based on an array representing the levels, an array representing the lower bounds of the levels, the sum of peak power in kW and the energy generated per year in kWh
		/// </summary>
		/// <param name="sumPeakPower">Sum of peak power in kW</param>
		/// <param name="energyPerYear">Energy generated per year in kWh</param>
		public abstract double ComputeReimbursementPerYear(double sumPeakPower, double energyPerYear);

		/// <summary>
		/// Create the parameter control for a derived class
		/// </summary>
		public abstract ISolarParamsControl CreateParamsControl();

		#endregion

		/// <summary> <metadata locale="de-DE">Name</metadata> </summary> <remarks>Name</remarks>
		private string _name;
		/// <summary> <metadata locale="de-DE">Kommentar</metadata> </summary> <remarks>Kommentar</remarks>
		private string _comment;
		/// <summary> <metadata locale="de-DE">Liste mit Vergütungssätzen je nach Leistungsklasse aufsteigend. In ct/kWh</metadata> </summary> <remarks>Liste mit Vergütungssätzen je nach Leistungsklasse aufsteigend. In ct/kWh</remarks>
		private List<double> _levels;
		/// <summary> <metadata locale="de-DE">Liste mit Leistungsbeschränkungen aufsteigend. In kWp</metadata> </summary> <remarks>Liste mit Leistungsbeschränkungen aufsteigend. In kWp</remarks>
		private List<double> _boundaries;
		/// <summary> <metadata locale="de-DE">Format-String für XML-Node-Namen</metadata> </summary> <remarks>Format-String für XML-Node-Namen</remarks>
		private const string _LevelNodeFormatString = "Level{0:D2}";
		/// <summary> <metadata locale="de-DE">Anzahl möglicher Vergütungssatz-Level ohne Null-Wert</metadata> </summary> <remarks>Anzahl möglicher Vergütungssatz-Level ohne Null-Wert</remarks>
		private const int _MaximumLevels = 16;

		/// <summary> <metadata locale="de-DE">Gibt jedem Locale einen passenden <seealso cref="SolarReimbursementData"/> Subtyp zurück</metadata> </summary> <remarks>Gibt jedem Locale einen passenden <seealso cref="SolarReimbursementData"/> Subtyp zurück</remarks>
		private static readonly Dictionary<string, Type> _localeDataType = new Dictionary<string, Type>(8);

		/// <summary>
		/// Standard constructor
		/// </summary>
		protected SolarReimbursementData(string id, int count) : base(id)
		{
			// The count only sets the initial capacity; both lists start empty.
			_levels = new List<double>(count);
			_boundaries = new List<double>(count);
		}

		/// <summary>
		/// Copy Constructor
		/// </summary>
		/// <param name="source">Copy source</param>
		protected SolarReimbursementData(SolarReimbursementData source) : base(source)
		{
			_name = source._name;
			_comment = source._comment;
			// New lists are made so the copy and the source never share and change each other's
			// levels or boundaries.
			_levels = new List<double>(source._levels);
			_boundaries = new List<double>(source._boundaries);
		}

		/// <summary>
		/// Serialization constructor
		/// </summary>
		/// <param name="info">Serialization info</param>
		/// <param name="context">Streaming context</param>
		protected SolarReimbursementData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			_name = info.GetString("name");
			_comment = info.GetString("comment");

			// Import levels
			int count = info.GetInt32("levelCount");
			// levelCount alone decides how many levels and boundaries are read, so both lists
			// always come back with the same length.
			_levels = new List<double>(count);
			for (int level = 0; level < count; level++)
			{
				// Keys use two digits, so index 5 reads "Level05".
				_levels.Add(info.GetDouble(string.Format(_LevelNodeFormatString, level)));
			}

			// Import boundaries			
			_boundaries = new List<double>(count);
			// Boundaries are read from keys offset by 4, or by levelCount when larger, from their
			// index; with levelCount 3, levels use Level00 to Level02 and boundaries Level04 to Level06.
			int boundaryOffset = Math.Max(4 /* overflow */, count);
			for (int boundary = boundaryOffset; boundary < count + boundaryOffset; boundary++)
			{
				_boundaries.Add(info.GetDouble(string.Format(_LevelNodeFormatString, boundary)));
			}
		}

		#region CyDialogData Overrides

		/// <summary>
		/// Overrides <c>GetObjectData</c> of <see cref="UniqueObject{T}"/>
		/// </summary>
		/// <param name="info">Serialization info</param>
		/// <param name="context">Streaming context</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("name", _name);
			info.AddValue("comment", _comment);

			// Export levels
			info.AddValue("levelCount", _levels.Count);
			// Write and read must use the same key format and offset; changing one without the
			// other breaks saved data.
			for(int level = 0; level < _levels.Count; level++)
			{
				info.AddValue(string.Format(_LevelNodeFormatString, level), _levels[level]);
			}

			// Export boundaries
			int boundaryOffset = Math.Max(4 /* overflow */, _levels.Count);
			for(int boundary = boundaryOffset; boundary < _levels.Count + boundaryOffset; boundary++)
			{
				info.AddValue(string.Format(_LevelNodeFormatString, boundary), _boundaries[boundary - boundaryOffset]);
			}
		}

		/// <summary>
		/// Copies all values to <paramref name="destination"/> if it has the same identifier
		/// </summary>
		/// <param name="destination">Copy target</param>
		public virtual void CopyValuesTo(SolarReimbursementData destination)
		{
			if (destination == null) throw new BaseArgumentNullException(nameof(destination));

			if (destination == this)
				return;

			// Values are only copied between objects with the same identifier; any other
			// destination is left unchanged without an error.
			if (!destination.Identifier.Equals(Identifier))
				return;

			destination._name = _name;
			destination._comment = _comment;
			// The destination lists are cleared and refilled rather than replaced, so references
			// others hold to them see the new values.
			destination._levels.Clear();
			foreach (double level in _levels)
			{
				destination._levels.Add(level);
			}
			destination._boundaries.Clear();
			foreach(double level in _boundaries)
			{
				destination._boundaries.Add(level);
			}
		}

		/// <summary>
		/// Copies all values from <paramref name="source"/>
		/// </summary>
		/// <param name="source">Copy source</param>
		public virtual void CopyValuesFrom(SolarReimbursementData source)
		{
			if (source == null) throw new BaseArgumentNullException(nameof(source));

			if (source == this)
				return;

			// Copying is delegated to the source, so an override of CopyValuesTo in the source
			// type decides what is taken over.
			source.CopyValuesTo(this);
		}

		#endregion

		#region Properties

		/// <summary> <metadata locale="de-DE">Name</metadata> </summary> <remarks>Name</remarks>
		public string Name
		{
			get => _name;
			set => _name = value;
		}

		/// <summary> <metadata locale="de-DE">Kommentar</metadata> </summary> <remarks>Kommentar</remarks>
		public string Comment
		{
			get => _comment;
			set => _comment = value;
		}

		/// <summary> <metadata locale="de-DE">Liste mit Vergütungssätzen je nach Leistungsklasse aufsteigend. In ct/kWh</metadata> </summary> <remarks>Liste mit Vergütungssätzen je nach Leistungsklasse aufsteigend. In Cent/kWh</remarks>
		public List<double> Levels
		{
			// The list is returned by reference, so callers changing it change this object
			// directly.
			get => _levels;
			set => _levels = value;
		}

		/// <summary> <metadata locale="de-DE">Liste mit Leistungsbeschränkungen. In kWp</metadata> </summary> <remarks>Liste mit Leistungsbeschränkungen aufsteigend. In kWp</remarks>
		public List<double> Boundaries
		{
			get => _boundaries;
			set => _boundaries = value;
		}

		#endregion

		/// <summary>
		/// Restore config data
		/// </summary>
		/// <param name="configCategory">Configuration category containing reimbursement data</param>
		public virtual bool ReadFromConfig(CyConfigCategory configCategory)
		{
			if (configCategory == null) return false;

			try
			{
				_name = configCategory.GetValue("Name", string.Empty);
				_comment = configCategory.GetValue("Comment", string.Empty);

				// Reading stops at the first zero value, so a zero rate or boundary ends the list
				// and any later entries are dropped.
				readValues(configCategory, _levels, "Level");
				readValues(configCategory, _boundaries, "Boundary");
				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}

			return false;
		}

		/// <summary>
		/// Persist data in "solarConfig.xml"
		/// </summary>
		/// <returns>True if successfull; otherwise false</returns>
		public bool WriteToConfig()
		{
			try
			{
				// Locale comes from the derived class and must match the name of a top-level
				// category in the solar configuration.
				CyConfigCategory locale = GlobalConfig.SolarConfig.Categories[Locale];
				if (locale == null)
				{
					Logging.Log(null, string.Format("No category found in 'solarConfig' for locale '{0}'", Locale));
					return false;
				}

				// Write reimbursement data
				CyConfigCategory category = locale.Categories["Reimbursement"];
				if (category == null || category.Categories.Count == 0)
				{
					Logging.Log(null, string.Format("No reimbursement data found in 'solarConfig' for locale '{0}'", Locale));
					return false;
				}

				// Find current item
				CyConfigCategory item = category.Categories[Identifier];
				if (item == null)
				{
					Logging.Log(null, string.Format("No reimbursement item '{1}' found in 'solarConfig' for locale '{0}'", Locale, Identifier));
					return false;
				}
				
				// Only indices present in the lists are written, followed by a zero so entries with
				// higher indices left from a longer earlier list are not read back.
				writeValues(item, _levels, "Level");
				writeValues(item, _boundaries, "Boundary");
				// The result reports whether persisting succeeded; a failure here is returned as
				// false without logging.
				return item.Configuration.PersistChanges();
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}

			return false;
		}

		/// <summary>
		/// Serves as hash and display value for <see cref="UniqueObjectComboBox{T}"/>
		/// </summary>
		/// <returns>A string that represents the current object</returns>
		public override string ToString()
		{
			return _name;
		}

		/// <summary>
		/// Provides access to the registered <see cref="SolarReimbursementData"/> Subtypes
		/// </summary>
		public static Dictionary<string, Type> LocalDataTypes => _localeDataType;

		/// <summary>
		/// Add all available reimbursement data as items to <paramref name="comboBox"/>
		/// </summary>
		/// <param name="comboBox">Combo box</param>
		/// <param name="locale">Locale name</param>
		public static void InitializeComboBox(UniqueObjectComboBox<string> comboBox, string locale)
		{
			try
			{
				if (comboBox == null || GlobalConfig.SolarConfig == null) return;

				comboBox.Items.Clear();

				// Determine the current locale category
				CyConfigCategory category = GlobalConfig.SolarConfig.Categories[locale];
				if (category == null)
				{
					Logging.Log(null, string.Format("No category found in 'solarConfig' for locale '{0}'", locale));
					return;
				}

				// Get the derived type for the passed locale name
				Type resultType;
				// A locale with configuration data but no registered subtype yields an empty combo
				// box.
				if (!_localeDataType.TryGetValue(locale, out resultType))
				{
					Logging.Log(null, string.Format("No valid data type registered for locale '{0}'", locale));
					return;
				}

				// Determine the reimbursement data categories
				CyConfigCategory reimbursements = category.Categories["Reimbursement"];
				if (reimbursements == null || reimbursements.Categories.Count == 0)
				{
					Logging.Log(null, string.Format("No reimbursement data found in 'solarConfig' for locale '{0}'", locale));
					return;
				}

				// Create instance of resultType for each found reimbursement config and add it to combo box
				foreach (CyConfigCategory item in reimbursements.Categories)
				{
					// The subtype needs a public constructor taking the item name as its only
					// string argument, or CreateInstance throws and the remaining items are
					// skipped.
					SolarReimbursementData solarData = Activator.CreateInstance(resultType, item.ItemName) as SolarReimbursementData;
					if (solarData != null && solarData.ReadFromConfig(item) )
						comboBox.Items.Add(solarData);
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
			}
		}

		/// <summary>
		/// Create a reimbursement with default data
		/// </summary>
		/// <param name="preferredLocale">Preferred locale</param>
		/// <returns>Default reimbursement or null</returns>
		public static SolarReimbursementData CreateDefaultData(string preferredLocale)
		{
			try
			{
				if (GlobalConfig.SolarConfig == null) return null;

				// Use default category (first) if preferred cannot be found
				CyConfigCategory locale = GlobalConfig.SolarConfig.Categories[preferredLocale];
				// If the preferred locale is missing, the first configured locale is used instead;
				// only an empty configuration returns null.
				if (locale == null && GlobalConfig.SolarConfig.Categories.Count > 0)
				{
					locale = GlobalConfig.SolarConfig.Categories[0];
				}
				if (locale == null)
				{
					Logging.Log(null, string.Format("No category found in 'solarConfig' for locale '{0}'", preferredLocale));
					return null;
				}


				// Get the derived type for the passed locale name
				Type resultType;
				if (!_localeDataType.TryGetValue(locale.ItemName, out resultType))
				{
					Logging.Log(null, string.Format("No valid data type registered for locale '{0}'", locale.ItemName));
					return null;
				}

				// Determine the reimbursement data categories
				CyConfigCategory reimbursements = locale.Categories["Reimbursement"];
				if (reimbursements == null || reimbursements.Categories.Count == 0)
				{
					Logging.Log(null, string.Format("No reimbursement data found in 'solarConfig' for locale '{0}'", locale.ItemName));
					return null;
				}

				// Get the default reimbursement with default flag, or first one
				CyConfigCategory defaultCat = null;
				foreach (CyConfigCategory item in reimbursements.Categories)
				{
					// The first entry with the Default flag wins; if none is flagged, the first
					// entry is used.
					if (item.GetValue("Default", false))
					{
						defaultCat = item;
						break;
					}
				}
				if (defaultCat == null) defaultCat = reimbursements.Categories[0];
					
				var result = Activator.CreateInstance(resultType, defaultCat.ItemName) as SolarReimbursementData;
				// Null is returned when the instance cannot be created as this type or its
				// configuration fails to read.
				if (result != null && result.ReadFromConfig(defaultCat) )
				{
					return result;
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
			}
			return null;
		}

		/// <summary>
		/// Locate the <see cref="SolarReimbursementData"/> category for a specific locale and identifier
		/// </summary>
		/// <param name="locale">Locale key</param>
		/// <param name="identifier">Identifier, like name or GUID</param>
		/// <returns>The config category for a specific locale or null</returns>
		public static CyConfigCategory GetReimbursementCategory(string locale, string identifier)
		{
			try
			{
				if (GlobalConfig.SolarConfig == null) return null;
				
				// Use default category (first) if no match can be found
				CyConfigCategory localeData = GlobalConfig.SolarConfig.Categories[locale];
				// As in CreateDefaultData, an unknown locale falls back to the first configured
				// locale, so the identifier is then looked up there.
				if (localeData == null && GlobalConfig.SolarConfig.Categories.Count > 0)
				{
					localeData = GlobalConfig.SolarConfig.Categories[0];
				}
				if (localeData == null)
				{
					Logging.Log(null, string.Format("No category found in 'solarConfig' for locale '{0}'", locale));
					return null;
				}

				// Determine the reimbursement data categories
				CyConfigCategory reimbursements = localeData.Categories["Reimbursement"];
				if (reimbursements == null || reimbursements.Categories.Count == 0)
				{
					Logging.Log(null, string.Format("No reimbursement data found in 'solarConfig' for locale '{0}'", localeData.ItemName));
					return null;
				}

				foreach (CyConfigCategory item in reimbursements.Categories)
				{
					// Identifiers are compared by exact, case-sensitive string equality.
					if (item.ItemName == identifier)
						return item;
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
			}

			return null;
		}

		/// <summary>
		/// Read values for a <see cref="SolarReimbursementData"/> instance
		/// </summary>
		/// <param name="category">Category for the reimbursement data object</param>
		/// <param name="values">Values holder</param>
		/// <param name="nodeName">Subnode name</param>
		private static void readValues(CyConfigCategory category, List<double> values, string nodeName)
		{
			values.Clear();
			// At most _MaximumLevels values are read, keys indexed from 0, such as "Level0" to
			// "Level15".
			for(int i = 0; i < _MaximumLevels; i++)
			{
				// A missing key reads as 0.0 and therefore ends the list as well.
				double level = category.GetValue(string.Format("{0}{1}", nodeName, i), 0.0);
				if (Util.NearZero(level))
					break;

				values.Add(level);
			}
		}

		/// <summary>
		/// Write values for a <see cref="SolarReimbursementData"/> instance
		/// </summary>
		/// <param name="category">Category for the reimbursement data object</param>
		/// <param name="values">Values holder</param>
		/// <param name="nodeName">Subnode name</param>
		private static void writeValues(CyConfigCategory category, List<double> values, string nodeName)
		{
			for (int i = 0; i < values.Count; i++)
			{
				// Keys here have no leading zeros, matching readValues but not the serialization
				// keys.
				category.SetValue(string.Format("{0}{1}", nodeName, i), values[i]);
			}
			if (values.Count < _MaximumLevels)
				category.SetValue(string.Format("{0}{1}", nodeName, values.Count), 0.0);
		}
	}
}
