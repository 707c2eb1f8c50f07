/*
 * Describes a roof mounting profile: name, text, producer, product id and packaging unit, plus an
 * icon and an image that the instance owns. Profiles are built from the "Mounting"/"Profiles"
 * configuration through ReadFromConfig, either all at once into a combo box or one at a time by
 * identifier. They can be cloned, which copies the images, and serialized with a version byte.
 * Equality and hashing compare identifier and name ignoring case, and Dispose or the image setters
 * release the owned images.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;

using Brivelin.CyGUI.Controls;


namespace Brivelin.CyAEC.Elements.RoofPanels
{
    /// <summary>
    /// Binary serialization goes through the protected SerializationInfo constructor and
    /// GetObjectData, so both must use the same key names.
    /// </summary>
    [Serializable]
    public class RoofMountingProfile : UniqueObject<string>, IDisposable
    {
        #region Private Fields

        /// <summary>
        /// Starts at 1 for new objects, and the deserializing constructor replaces it with the
        /// stored byte. GetObjectData writes _lastVersion instead of this field.
        /// </summary>
        private readonly byte _version = 1;

        private string _name = null;
        private string _text = null;
        private string _producer = null;

        private string _productId = null;
        /// <summary>
        /// Stays zero until ReadFromConfig runs, which falls back to 1.0 when the key is absent.
        /// </summary>
        private float _packagingUnit = 0.0f;

        /// <summary>
        /// Both images are owned by this instance: Dispose and the property setters release them,
        /// and the copy constructor clones them instead of sharing them.
        /// </summary>
        private Image _icon = null;
        private Image _image = null;

        #region Flags

        /// <summary>
        /// Once this is set, Dispose(bool) does not release the images a second time.
        /// </summary>
        private bool _disposed = false;
        private const byte _lastVersion = 1;

        #endregion //Flags

        #endregion // Private Fields


        #region Construction and Initializing

        /// <summary>
        /// The text fields stay null and the packaging unit stays zero until they are set or read
        /// from configuration.
        /// </summary>
        public RoofMountingProfile( string identifier )
            : base( identifier )
        {

        }

        /// <summary>
        /// Clone uses this copy constructor. The strings can be shared because they are immutable,
        /// but the images are cloned so that disposing one profile leaves the other's images
        /// usable.
        /// </summary>
        public RoofMountingProfile( RoofMountingProfile source )
            : base( source )
        {
            _name = source._name;
            _text = source._text;
            _producer = source._producer;
            _productId = source._productId;
            _packagingUnit = source._packagingUnit;

            _icon = ( source._icon != null ) ? (Image)source._icon.Clone() : null;
            _image = ( source._image != null ) ? (Image)source._image.Clone() : null;
        }

        #region ISerializable

        /// <summary>
        /// Reads the keys that GetObjectData writes, in order. If a key is missing, the exception
        /// is logged and the remaining fields keep their defaults, so the caller still gets a
        /// partly filled object.
        /// </summary>
        protected RoofMountingProfile( SerializationInfo info, StreamingContext context )
            : base( info, context )
        {
            try
            {
                _version         = info.GetByte( "version" );
                _name            = info.GetString( "name" );
                _text            = info.GetString( "text" );
                _producer        = info.GetString( "producer" );
                _productId       = info.GetString( "productId" );
                _packagingUnit   = info.GetSingle( "packagingUnit" );
                _icon            = (Image)info.GetValue( "icon", typeof( Image ) );
                _image           = (Image)info.GetValue( "image", typeof( Image ) );
            }
            catch (Exception exception)
            {
                Logging.Log( this, exception );
            }
        }
        public override Object Clone()
        {
            return new RoofMountingProfile( this );
        }
        public override void GetObjectData( SerializationInfo info, StreamingContext context )
        {
            // The base data goes first so that the base deserializing constructor finds its own
            // entries.
            base.GetObjectData( info, context );

            info.AddValue( "version", _lastVersion );
            info.AddValue( "name", _name );
            info.AddValue( "text", _text );
            info.AddValue( "producer", _producer );
            info.AddValue( "productId", _productId );
            info.AddValue( "packagingUnit", _packagingUnit );
            info.AddValue( "icon", _icon );
            info.AddValue( "image", _image );
        }
        #endregion //ISerializable


        #region Destructor Dispose Pattern

        public void Dispose()
        {
            Dispose( true );
        }

        /// <summary>
        /// When disposing is false, the object is only marked as disposed and the images are not
        /// touched. The fields are not cleared, so Icon and Image still return the disposed images
        /// afterwards.
        /// </summary>
        protected virtual void Dispose( Boolean disposing )
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    if (_icon != null) 
                        _icon.Dispose();

                    if (_image != null) 
                        _image.Dispose();
                }
            }

            _disposed = true;
        }
        #endregion //Destructor Dispose Pattern

        #endregion



        #region Public Properties

        public String Name
        {
            get => _name;
            set => _name = value;
        }

        public String Text
        {
            get => _text;
            set => _text = value;
        }

        public String Producer
        {
            get => _producer;
            set => _producer = value;
        }

        public String ProductId
        {
            get => _productId;
            set => _productId = value;
        }

        public Single PackagingUnit
        {
            get => _packagingUnit;
            set => _packagingUnit = value;
        }

        public Image Icon
        {
            get => _icon;
            set
            {
                // The setter takes ownership of the new image and disposes the old one. Assigning
                // the same instance again keeps it undisposed.
                if (_icon != null && !ReferenceEquals( _icon, value ))
                    _icon.Dispose();
                
                _icon = value;
            }
        }

        /// <summary>
        /// Follows the same ownership rule as Icon: a different instance disposes the previous
        /// image, and re-assigning the same one keeps it.
        /// </summary>
        public Image Image
        {
            get => _image;
            set
            {
                if (_image != null && !ReferenceEquals( _image, value ))
                    _image.Dispose();
                
                _image = value;
            }
        }

        #endregion //Public Properties


        #region Public Methods

        /// <summary>
        /// A missing string key yields an empty string and a missing packaging unit yields 1.0. The
        /// method returns false for a null category or after logging any exception, and values read
        /// before the failure keep their new contents.
        /// </summary>
        public virtual bool ReadFromConfig( CyConfigCategory configCategory )
        {
            if (configCategory is null)
                return false;

            try
            {
                //  Reading the config values
                _name          = configCategory.GetValue<String>( "Name", String.Empty );
                _text          = configCategory.GetValue<String>( "Text", String.Empty );
                _productId     = configCategory.GetValue<String>( "ProductId", String.Empty );
                _packagingUnit = configCategory.GetValue<Single>( "PackagingUnit", 1.0f );

                _producer      = configCategory.GetValue<String>( "Producer", String.Empty );

                //  The following might not exist, this is not an error but its handled gracefully
                String fileName = System.IO.Path.Combine( GlobalConfig.AppPlugInPath, configCategory.GetValue<String>( "Icon", String.Empty ) );
                // An empty "Icon" entry combines to the plug-in folder itself, and File.Exists
                // returns false for a directory, so no icon is loaded. Image.FromFile keeps the
                // file locked until the image is disposed.
                if (System.IO.File.Exists( fileName ))
                    _icon = Image.FromFile( fileName );

                fileName = System.IO.Path.Combine( GlobalConfig.AppPlugInPath, configCategory.GetValue<String>( "Image", String.Empty ) );
                if (System.IO.File.Exists( fileName ))
                    _image = Image.FromFile( fileName );


                return true;
            }
            catch (Exception exception)
            {
                Logging.Log( this, exception );
            }

            return false;
        }

        /// <summary>
        /// Returns null for a profile whose name was never set.
        /// </summary>
        public override String ToString()
        {
            return _name;
        }

        /// <summary>
        /// The type test uses "is", so an instance of a subclass can compare equal.
        /// </summary>
        public override bool Equals( Object obj )
        {
            if (obj is null)        
                return false;

            if (!( obj is RoofMountingProfile ))
                return false;

            // Both comparisons ignore case and use the current culture. For example, identifier
            // "Rail-A" with name "Alu" equals "rail-a" with "ALU". Two null names also compare
            // equal.
            return ( ( String.Compare( Identifier, ( (RoofMountingProfile)obj ).Identifier, true ) == 0 ) &&
                     ( String.Compare( _name, ( (RoofMountingProfile)obj ).Name, true ) == 0 ) );
        }

        public override int GetHashCode()
        {
            // This hash ignores case like Equals, so profiles differing only in case hash alike.
            // A null name hashes as 0.
            return StringComparer.CurrentCultureIgnoreCase.GetHashCode( Identifier ) ^
                   ( _name is null ? 0 : StringComparer.CurrentCultureIgnoreCase.GetHashCode( _name ) );
        }

        #endregion //Public Methods


        #region Static Methods
        /// <summary>
        /// Adds one profile per child category of "Mounting"/"Profiles" and skips children whose
        /// ReadFromConfig returns false. When SolarConfig is null, the method returns before the
        /// items are cleared. After an exception the box may be left partly filled.
        /// </summary>
        public static void InitializeComboBox( UniqueObjectComboBox<String> comboBox )
        {
            try
            {
                if (comboBox is null || GlobalConfig.SolarConfig is null)
                    return;

                //  Remove entries
                comboBox.Items.Clear();

                //  Retrieve the config
                CyConfigCategory configCategory = GlobalConfig.SolarConfig.Categories[ "Mounting" ];
                // A missing category disables the box, which has already been emptied.
                if (configCategory is null)
                {
                    comboBox.Enabled = false;
                    return;
                }

                CyConfigCategory mountingProfilesCategory = configCategory.Categories[ "Profiles" ];
                if (mountingProfilesCategory is null || mountingProfilesCategory.Categories.Count == 0)
                {
                    comboBox.Enabled = false;
                    return;
                }

                //  Fill the list with the mounting profile data
                foreach (CyConfigCategory profileConfig in mountingProfilesCategory.Categories)
                {
                    // The child category's item name becomes the profile's identifier, and this is
                    // the key that CreateMountingProfileData later matches against.
                    RoofMountingProfile profile = new RoofMountingProfile( profileConfig.ItemName );
                    if (profile.ReadFromConfig( profileConfig ))
                        comboBox.Items.Add( profile );
                }

                // The box is enabled even when every child failed to read and the list is empty.
                comboBox.Enabled = true;
            }
            catch (Exception exception)
            {
                Logging.Log( null, exception );
            }
        }

        /// <summary>
        /// Finds the first child category whose item name matches the identifier ignoring case, and
        /// builds a profile from it. The method returns null for a null configuration, an empty
        /// identifier, missing categories, no match, a failed read or an exception.
        /// </summary>
        public static RoofMountingProfile CreateMountingProfileData( String identifier )
        {
            try
            {
                if (GlobalConfig.SolarConfig is null || String.IsNullOrEmpty( identifier ))
                    return null;

                //  Retrieve the config
                CyConfigCategory configCategory = GlobalConfig.SolarConfig.Categories[ "Mounting" ];
                if (configCategory is null)
                {
                    // Only a missing "Mounting" category is logged; a missing or empty "Profiles"
                    // category returns null without a log entry.
                    Logging.Log( null, $"No mounting category found in 'solarConfig'.", LoggingType.Error );
                    return null;
                }

                CyConfigCategory mountingProfilesCategory = configCategory.Categories[ "Profiles" ];
                if (mountingProfilesCategory is null || 
                    mountingProfilesCategory.Categories.Count == 0)
                {
                    return null;
                }

                //  Iterate the config
                foreach (CyConfigCategory category in mountingProfilesCategory.Categories)
                {
                    if (String.Compare( category.ItemName, identifier, true ) == 0)
                    {
                        RoofMountingProfile mountingProfile = new RoofMountingProfile( category.ItemName );

                        // The break ends the search at the first match, so a later category whose
                        // name differs only in case is never tried.
                        if (!mountingProfile.ReadFromConfig( category ))
                            break;

                        return mountingProfile;
                    }
                }
            }
            catch (Exception exception)
            {
                Logging.Log( null, exception );
            }

            // Every path that fails or finds no match ends here.
            return null;
        }
        #endregion //Static Methods
    }
}
