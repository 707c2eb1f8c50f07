/*
 * Holds one solar data entry keyed by a string identifier, with a display name. InitializeComboBox
 * walks every category of the global solar configuration, builds one SolarData per category with
 * the category's ItemName as identifier, reads its Name and adds only entries whose read
 * succeeded. The constructors are protected, so outside code gets instances from the combo box or
 * from Clone.
 */
using System;
using System.Data;

using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;

using CyBaseArgumentNullException = Torvolio.PrilaZo.BaseArgumentNullException;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// The 'SolarData' class.
	/// </summary>
	public class SolarData : UniqueObject<string>
	{
	    private string name;

		protected SolarData(string identifier) : base(identifier)
		{
		}

		protected SolarData(SolarData source) : base(source)
		{
		    name = source.name;
		}

        public override object Clone()
        {
            return new SolarData(this);
        }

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

        /// <summary>
        /// Returns false for a null category or when reading throws, after logging the exception; a
        /// missing Name key yields an empty string.
        /// </summary>
        public virtual bool ReadFromConfig(CyConfigCategory configCategory)
        {
            if (configCategory == null)
                return false;

            try
            {
                // Read general data
                name = configCategory.GetValue<string>("Name", string.Empty);
                
                return true;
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

	    public static void InitializeComboBox(UniqueObjectComboBox<string> comboBox)
	    {
            try
            {
                // Returns before clearing the items, so an existing list stays as it is when the
                // combo box or the configuration is absent.
                if (comboBox == null || PrilaZo.GlobalConfig.SolarConfig == null)
                    return;

                comboBox.Items.Clear();

                foreach (CyConfigCategory categoryLocale in PrilaZo.GlobalConfig.SolarConfig.Categories)
                {
                    SolarData solarData = new SolarData(categoryLocale.ItemName);
                    if (solarData.ReadFromConfig(categoryLocale))
                    {
                        comboBox.Items.Add(solarData);
                    }
                }
            }
            catch (Exception e)
            {
                PrilaZo.Logging.Log(null, e);
            }
	    }
	}
}
