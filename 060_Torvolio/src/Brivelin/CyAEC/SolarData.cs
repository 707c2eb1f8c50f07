using System;
using Brivelin.CyGUI.Controls;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;

namespace Brivelin.CyAEC
{
	/// <summary>
	/// Contains common solar module data
	/// </summary>
	public class SolarData : UniqueObject<string>
	{
		/// <summary> <metadata locale="de-DE">Name</metadata> </summary> <remarks>Name</remarks>
		private string _name;

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="source">Copy source</param>
		protected SolarData(SolarData source) : base(source)
		{
			// The name is copied as a reference; strings are immutable, so the copy never changes
			// with the source.
			_name = source._name;
		}

		protected SolarData(string identifier) : base(identifier) { }

		/// <summary>
		/// Method to create a copy of this instance
		/// </summary>
		/// <returns>Cloned instance</returns>
		public override object Clone()
		{
			// Clone always creates a SolarData, so a derived class must override it to keep its
			// own type.
			return new SolarData(this);
		}

		#region Properties

		/// <summary>
		/// Get/Set the name of this solar module
		/// </summary>
		public string Name
		{
			get => _name;
			set => _name = value;
		}

		#endregion

		/// <summary>
		/// Restore config data
		/// </summary>
		public virtual bool ReadFromConfig(CyConfigCategory configCategory)
		{
			if (configCategory == null) return false;

			try
			{
				// A missing Name entry gives an empty string, not null, so ToString then shows an
				// empty entry.
				_name = configCategory.GetValue("Name", string.Empty);
				return true;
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
			// Returns null when no name was set, so the combo box display and hashing depend on a
			// name being read or assigned.
			return _name;
		}

		/// <summary>
		/// Add all available solar data as items to <paramref name="comboBox"/>
		/// </summary>
		/// <param name="comboBox">Combo box</param>
		public static void InitializeComboBox(UniqueObjectComboBox<string> comboBox)
		{
			try
			{
				// Without a combo box or a loaded solar configuration the method returns and
				// leaves the existing items untouched.
				if (comboBox == null || GlobalConfig.SolarConfig == null) return;

				// Items are cleared first so repeated calls never list a module twice.
				comboBox.Items.Clear();

				foreach (CyConfigCategory category in GlobalConfig.SolarConfig.Categories)
				{
					SolarData solarData = new SolarData(category.ItemName);
					// Only categories that read without error are added; a failing one is logged
					// and skipped.
					if (solarData.ReadFromConfig(category))
						comboBox.Items.Add(solarData);
				}
			}
			catch (Exception ex)
			{
				// Errors are logged and end the loop, so the combo box may hold only part of the
				// modules.
				Logging.Log(null, ex);
			}
		}
	}
}
