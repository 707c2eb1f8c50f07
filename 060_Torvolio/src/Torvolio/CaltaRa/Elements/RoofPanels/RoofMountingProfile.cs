/*
 * RoofMountingProfile holds the descriptive data of one roof mounting profile (name, text,
 * producer, product id, packaging unit, icon and image) under the string identifier kept by its
 * base class. The static helpers walk the "Mounting"/"Profiles" categories of the solar
 * configuration, create one instance per child category and fill it through ReadFromConfig. They
 * do this either for every child, to fill a combo box, or for a single identifier. Instances own
 * their two images, which the property setters and Dispose release, and the copy constructor and
 * Clone duplicate. Binary serialization writes a version byte and the fields, and the protected
 * constructor reads them back.
 */
#region Using Directives

using System;
using System.IO;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyGUI.Controls;

#endregion

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    /// <summary>
    /// Roof mounting profile
    /// </summary>
    [Serializable]
    public class RoofMountingProfile : UniqueObject<string>, IDisposable
	{
		#region Constants

		/// <summary>
		/// Written under the "version" key by GetObjectData; the deserialization constructor reads
		/// that key back into _styleVersion.
		/// </summary>
		private const byte VERSION = 1;

        #endregion

        #region Fields

        /// <summary>
        /// Readed style data version
        /// </summary>
        private readonly byte _styleVersion = VERSION;

        private string _name;
		private string _text;
		private string _manufacturer;
		private string _productId;
		/// <summary>
		/// ReadFromConfig sets this to 1.0 when the configuration has no "PackagingUnit" value.
		/// </summary>
		private float _packagingUnit;
		private bool _isDisposed;

		/// <summary>
		/// Both images belong to this instance: Dispose and the property setters dispose them.
		/// </summary>
		private Image _icon;
		private Image _image;

		#endregion

		#region Constructors and Destructors

		public RoofMountingProfile(string identifier) :
			base(identifier)
		{
		}
		/// <summary>
		/// Strings are shared with the source, but the images are cloned, so disposing the copy
		/// leaves the source's images usable.
		/// </summary>
		public RoofMountingProfile(RoofMountingProfile source) :
			base(source)
		{
			_name = source._name;
			_text = source._text;
			_manufacturer = source._manufacturer;
			_productId = source._productId;
			_packagingUnit = source._packagingUnit;
			_icon = source._icon != null ? (Image)source._icon.Clone() : null;
			_image = source._image != null ? (Image)source._image.Clone() : null;
		}
		protected RoofMountingProfile(SerializationInfo info, StreamingContext context) :
			base(info, context)
		{

			// All reads share one try block, so the first missing key ends the reading. For
			// example, if "text" is absent, the name is kept while the text, producer, product id,
			// packaging unit and images stay at their defaults, and the error is only logged.
			try
			{
				_styleVersion = info.GetByte("version");

				_name = info.GetString("name");
				_text = info.GetString("text");
				_manufacturer = info.GetString("producer");
				_productId = info.GetString("productId");
				_packagingUnit = info.GetSingle("packagingUnit");

				_icon = (Image)info.GetValue("icon", typeof(Image));
				_image = (Image)info.GetValue("image", typeof(Image));
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception);
			}
		}

		#endregion

		#region IDisposable Members

		public void Dispose()
		{
			this.Dispose(true);
		}
		/// <summary>
		/// The flag is set on every call, so a second Dispose does nothing. Nothing is released
		/// when disposing is false.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!_isDisposed)
			{
				if (disposing)
				{
					if (_icon != null)
					{
						_icon.Dispose();
					}
					if (_image != null)
					{
						_image.Dispose();
					}
				}
			}
			_isDisposed = true;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Name of the roof mounting profile.
		/// </summary>
		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}
		/// <summary>
		/// Text of the roof mounting profile.
		/// </summary>
		public string Text
		{
			get { return _text; }
			set { _text = value; }
		}
		/// <summary>
		/// Manufacturer of the roof mounting profile.
		/// </summary>
		public string Producer
		{
			get { return _manufacturer; }
			set { _manufacturer = value; }
		}
		/// <summary>
		/// Product Id
		/// </summary>
		public string ProductId
		{
			get { return _productId; }
			set { _productId = value; }
		}
		/// <summary>
		/// Packgaing units per square meter
		/// </summary>
		public float PackagingUnit
		{
			get { return _packagingUnit; }
			set { _packagingUnit = value; }
		}
		/// <summary>
		/// Icon of the roof mounting profile.
		/// </summary>
		public Image Icon
		{
			get { return _icon; }
			set
			{
				// The setter takes ownership of the new image and disposes the old one, so a
				// caller must not keep using an image it got from the getter after assigning a
				// replacement. Assigning the same instance again keeps it undisposed.
				if (_icon != null && !ReferenceEquals(_icon, value))
				{
					// Assigning the same instance again keeps it undisposed.
					_icon.Dispose();
				}
				_icon = value;
			}
		}
		/// <summary>
		/// Image of the roof mounting profile.
		/// </summary>
		public Image Image
		{
			get { return _image; }
			set
			{
				if (_image != null && !ReferenceEquals(_image, value))
				{
					_image.Dispose();
				}
				_image = value;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Reads the specified configuration category.
		/// </summary>
		public virtual bool ReadFromConfig(CyConfigCategory configCategory)
		{
			// A null category leaves every field unchanged.
			if (configCategory == null)
			{
				return false;
			}
			try
			{
				// Missing keys fall back to empty strings, and to a packaging unit of 1.0.
				_name = configCategory.GetValue<string>("Name", string.Empty);
				_text = configCategory.GetValue<string>("Text", string.Empty);
				_productId = configCategory.GetValue<string>("ProductId", string.Empty);
				_packagingUnit = configCategory.GetValue<float>("PackagingUnit", 1.0F);
				_manufacturer = configCategory.GetValue<string>("Producer", string.Empty);


				// Image paths are relative to the plug-in folder. When "Icon" is missing, the
				// combined path is the folder itself, and File.Exists returns false for a
				// directory, so the current icon is kept.
				string iconFileName = Path.Combine(GlobalConfig.AppPlugInPath, configCategory.GetValue<string>("Icon", string.Empty));
				if (File.Exists(iconFileName))
				{
					_icon = Image.FromFile(iconFileName);
				}
				string imageFileName = Path.Combine(GlobalConfig.AppPlugInPath, configCategory.GetValue<string>("Image", string.Empty));
				if (File.Exists(imageFileName))
				{
					_image = Image.FromFile(imageFileName);
				}
				// The result is true even if neither image file exists. It is false only after an
				// exception, and any fields assigned before the failing step keep their new
				// values.
				return true;
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception);
			}
			return false;
		}

		#endregion

		#region Overrides

		public override string ToString()
		{
			// This is null until a name is set or read.
			return _name;
		}
		/// <summary>
		/// Determines whether the specified object is equal to the current object.
		/// </summary>
		public override bool Equals(object obj)
		{
			if (obj == null)
			{
				return false;
			}
			RoofMountingProfile other = obj as RoofMountingProfile;
			if (other != null)
			{
				// Both comparisons ignore case and use the current culture, so profiles with
				// identifiers "A1" and "a1" and equal names are equal. Text, producer and images
				// are not compared.
				return
                    String.Compare(base.Identifier, other.Identifier, true) == 0 &&
                    String.Compare(_name, other._name, true) == 0;
			}
			return false;
		}
		/// <summary>
		/// Serves as a hash function for a particular type.
		/// </summary>
		public override int GetHashCode()
		{
			// This matches Equals by hashing the same two values with the same case-insensitive
			// current-culture comparer, using 0 for a null value, so equal profiles give equal
			// hashes.
			return (base.Identifier != null ? StringComparer.CurrentCultureIgnoreCase.GetHashCode(base.Identifier) : 0) ^
				(_name != null ? StringComparer.CurrentCultureIgnoreCase.GetHashCode(_name) : 0);
		}

		public override object Clone()
		{
			// This goes through the copy constructor, so the clone gets its own image copies.
			return new RoofMountingProfile(this);
		}

		/// <summary>
		/// Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo"/> with the data needed to serialize the target object.
		/// </summary>
		/// <param name="info"><see cref="T:System.Runtime.Serialization.SerializationInfo"/> to populate with data.</param>
		/// <param name="context"><see cref="T:System.Runtime.Serialization.StreamingContext"/> for this serialization operation.</param>
		/// <exception cref="T:System.Security.SecurityException">The caller does not have the required permission.</exception>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{

			base.GetObjectData(info, context);

			// The constant VERSION is always written here, not the _styleVersion value that was
			// read in.
			info.AddValue("version", VERSION);

			// These key names must match those read by the deserialization constructor; "producer"
			// carries the manufacturer field.
			info.AddValue("name", _name);
			info.AddValue("text", _text);
			info.AddValue("producer", _manufacturer);
			info.AddValue("productId", _productId);
			info.AddValue("packagingUnit", _packagingUnit);

			info.AddValue("icon", _icon);
			info.AddValue("image", _image);
		}

        #endregion

        #region Static Methods coming from PlugInSolar

        public static void InitializeComboBox(
            UniqueObjectComboBox<string> comboBox)
        {
            try
            {
                // When this check returns, the existing items stay in the combo box.
                if (comboBox == null || GlobalConfig.SolarConfig == null)
                {
                    return;
                }
                // Items are cleared before the category checks, so a missing category leaves an
                // empty, disabled combo box.
                comboBox.Items.Clear();


                CyConfigCategory ccMountingStyles = GlobalConfig.SolarConfig.Categories["Mounting"];
                if (ccMountingStyles == null)
                {
                    comboBox.Enabled = false;
                    return;
                }

                CyConfigCategory ccProfiles = ccMountingStyles.Categories["Profiles"];
                if (ccProfiles == null || ccProfiles.Categories.Count == 0)
                {
                    comboBox.Enabled = false;
                    return;
                }

                // Each child category becomes a profile whose identifier is the category's item
                // name. Children that fail ReadFromConfig are left out, and the combo box is
                // enabled even if none were added.
                foreach (CyConfigCategory ccProfile in ccProfiles.Categories)
                {
                    RoofMountingProfile styleData =
                        new RoofMountingProfile(ccProfile.ItemName);
                    if (styleData.ReadFromConfig(ccProfile))
                    {
                        comboBox.Items.Add(styleData);
                    }
                }
                comboBox.Enabled = true;
            }
            catch (Exception exception)
            {
                // If an exception is thrown during the loop, the combo box keeps the items added
                // so far and its enabled state is not changed.
                Logging.Log(null, exception);
            }
        }
        /// <summary>
        /// Crea dali dati del profilo di montagggio
        /// </summary>
        public static RoofMountingProfile CreateMountingProfileData(string identifier)
        {
            try
            {
                if (GlobalConfig.SolarConfig == null
                    || String.IsNullOrEmpty(identifier))
                {
                    return null;
                }

                // get category
                CyConfigCategory ccMountingStyles = GlobalConfig.SolarConfig.Categories["Mounting"];
                if (ccMountingStyles == null)
                {
                    // Only a missing "Mounting" category is logged; a missing or empty "Profiles"
                    // category returns null silently.
                    Logging.Log(null, "No mounting category found in 'solarConfig'.", LoggingType.Error);
                    return null;
                }

                CyConfigCategory ccProfiles = ccMountingStyles.Categories["Profiles"];
                if (ccProfiles == null || ccProfiles.Categories.Count == 0)
                {
                    return null;
                }
                foreach (CyConfigCategory ccProfile in ccProfiles.Categories)
                {
                    // The item name is matched without regard to case, and the first match wins.
                    if (String.Compare(ccProfile.ItemName, identifier,
                        true) == 0)
                    {
                        RoofMountingProfile styleData =
                            new RoofMountingProfile(ccProfile.ItemName);
                        if (!styleData.ReadFromConfig(ccProfile))
                        {
                            // A match that cannot be read ends the search, so a later child with
                            // the same name is never tried and the method returns null.
                            break;
                        }
                        return styleData;
                    }
                }
            }
            catch (Exception exception)
            {
                Logging.Log(null, exception);
            }
            return null;
        }

        #endregion
    }
}
