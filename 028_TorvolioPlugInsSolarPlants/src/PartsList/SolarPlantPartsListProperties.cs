/*
 * Holds ten unit prices for a solar plant's parts list alongside the PlantPartsList created at
 * construction. The prices start from fixed defaults. ReadDefaults can overwrite them from a
 * configuration category and WriteDefaults stores them back; they also pass through ISerializable
 * under the same keys. CopyBasicValuesTo copies them for both cloning and CopyValuesTo.
 * AddDialogPages adds a PartsListPropertiesPage bound to this object to the dialog tree.
 */
using System;
using Torvolio.CyCore.Export;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    /// <summary>
    /// PartsList 
    /// </summary>
    [Serializable]
    [ClassVersionAttribute(1)]
    public class SolarPlantPartsListProperties : PartsListProperties, ICyDialogPageProvider, IPlantPartsList, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Each of these ten prices must appear under the same key in the serialization
        /// constructor, GetObjectData, CopyBasicValuesTo, ReadDefaults and WriteDefaults; a price
        /// left out of one of these is lost on that path.
        /// </summary>
        private double _modulePrice;
        private double _anchorPrice;
        private double _profileRmPrice;
        private double _upperProfileRmPrice;
        private double _midClampPrice;
        private double _endClampPrice;
        private double _crossClampPrice;
        private double _standPrice;
        private double _flatRoofProfileRmPrice;
        private double _endStandPrice;
        /// <summary>Class version supported by this class.</summary>
        private const int VERSION = 1;


        /// <summary>
        /// Creates a new instance of the <see cref="#SolarPlantPartsListProperties"/> type.
        /// </summary>
        public SolarPlantPartsListProperties(Type type, int subId)
            : base(type, subId)
        {
            // partsList is inherited; the PartsList property casts it to PlantPartsList, so it
            // must hold that type.
            partsList = new PlantPartsList();
            // These are fixed starting values; for example, a module starts at 160 and a stand at
            // 45, until ReadDefaults or deserialization replaces them.
            _anchorPrice = 6;
            _profileRmPrice = 6;
            _upperProfileRmPrice = 6;
            _midClampPrice = 1.5;
            _endClampPrice = 1.5;
            _crossClampPrice = 2;
            _modulePrice = 160;
            _standPrice = 45;
            _endStandPrice = 45;
            _flatRoofProfileRmPrice = 6;
        }
        public SolarPlantPartsListProperties(SolarPlantPartsListProperties source)
            : base(source)
        {
            // A null source raises BaseArgumentNullException; otherwise all ten prices are copied
            // from it.
            if (source == null)
            {
                throw new BaseArgumentNullException("source", "Trying to initialize a 'SolarPlantPartsListProperties' object using a null reference.");
            }
            source.CopyBasicValuesTo(this);

        }

        /// <summary>
        /// Creates a new instance of the <see cref="#SolarPlantPartsListProperties"/> type.
        /// </summary>
        /// <param name="info">Serialization information.</param>
        /// <param name="context">Streaming context.</param>
        protected SolarPlantPartsListProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // GetDouble throws SerializationException when a key is missing, so a stream lacking
            // any of these ten keys can't be loaded.
            _anchorPrice = info.GetDouble("anchorPrice");
            _profileRmPrice = info.GetDouble("profileRmPrice");
            _upperProfileRmPrice = info.GetDouble("upperProfileRmPrice");
            _midClampPrice = info.GetDouble("midClampPrice");
            _endClampPrice = info.GetDouble("endClampPrice");
            _crossClampPrice = info.GetDouble("crossClampPrice");
            _modulePrice = info.GetDouble("modulePrice");
            _standPrice = info.GetDouble("standPrice");
            _flatRoofProfileRmPrice = info.GetDouble("flatRoofProfileRmPrice");
            _endStandPrice = info.GetDouble("endStandPrice");

        }
        #region BASIC PROPERTIES

        /// <summary>
        /// Module price
        /// </summary>
        internal double ModulePrice
        {
            get
            {
                return _modulePrice;
            }
            set
            {
                _modulePrice = value;
            }
        }

        /// <summary>
        /// Anchoring price
        /// </summary>
        internal double AnchorPrice
        {
            get
            {
                return _anchorPrice;
            }
            set
            {
                _anchorPrice = value;
            }
        }

        /// <summary>
        /// The accessors do no range check, so zero or negative prices are stored as given.
        /// </summary>
        internal double CrossClampPrice
        {
            get
            {
                return _crossClampPrice;
            }
            set
            {
                _crossClampPrice = value;
            }
        }
        internal double EndClampPrice
        {
            get
            {
                return _endClampPrice;
            }
            set
            {
                _endClampPrice = value;
            }
        }
        /// <summary>
        /// Load profile price per meter value
        /// </summary>
        internal double ProfileRmPrice
        {
            get
            {
                return _profileRmPrice;
            }
            set
            {
                _profileRmPrice = value;
            }
        }
        /// <summary>
        /// Load profile price per meter value
        /// </summary>
        internal double UpperProfileRmPrice
        {
            get
            {
                return _upperProfileRmPrice;
            }
            set
            {
                _upperProfileRmPrice = value;
            }
        }
        /// <summary>
        /// MidClampPrice
        /// </summary>
        internal double MidClampPrice
        {
            get
            {
                return _midClampPrice;
            }
            set
            {
                _midClampPrice = value;
            }
        }
        /// <summary>
        /// Stand price
        /// </summary>
        internal double StandPrice
        {
            get
            {
                return _standPrice;
            }
            set
            {
                _standPrice = value;
            }
        }

        internal double FlatRoofProfileRmPrice
        {
            get
            {
                return _flatRoofProfileRmPrice;
            }
            set
            {
                _flatRoofProfileRmPrice = value;
            }
        }
        internal double EndStandPrice
        {
            get
            {
                return _endStandPrice;
            }
            set
            {
                _endStandPrice = value;
            }
        }
        #endregion // BASIC PROPERTIES

        #region BASICS

        /// <summary>
        /// Copy all values from this object to the destination object in the parameter list.
        /// </summary>
        /// <param name="destination">Destination object.</param>
        /// <exception cref="BaseArgumentNullException"> 
        /// if parameter 'destination' is a null reference.</exception>
        /// <exception cref="BaseArgumentException"> 
        /// if parameter 'destination' is not of type 'PartsListProperties'.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // Copying onto itself does nothing, and a destination that is null or of another
            // CyDialogData type throws rather than being partly filled.
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }

            SolarPlantPartsListProperties partsListProperties = destination as SolarPlantPartsListProperties;
            if (partsListProperties == null)
            {
                throw new BaseArgumentException("Parameter 'destination' is not of type 'PartsListProperties'.");
            }

            // This method copies only the ten prices; it doesn't call the base copy and doesn't
            // touch the parts list.
            this.CopyBasicValuesTo(partsListProperties);
        }
        /// <summary>
        /// Creates an exact copy of this object.
        /// </summary>
        /// <returns> The object this method creates, cast as an object. </returns>
        public override object Clone()
        {
            // Cloning goes through the copy constructor, which copies the prices with
            // CopyBasicValuesTo.
            return new SolarPlantPartsListProperties(this);
        }

        /// <summary>
        /// Interface implementation for <see cref="ISerializable"/> type.
        /// </summary>
        /// <param name="info">Serialization information.</param>
        /// <param name="context">Streaming context.</param>
        public override void GetObjectData(SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // Base data is written first, then the prices; SerializationInfo looks values up by
            // name, so the key order here needn't match the reading constructor.
            base.GetObjectData(info, context);
            info.AddValue("midClampPrice", _midClampPrice, typeof(double));
            info.AddValue("endClampPrice", _endClampPrice, typeof(double));
            info.AddValue("profileRmPrice", _profileRmPrice, typeof(double));
            info.AddValue("upperProfileRmPrice", _upperProfileRmPrice, typeof(double));
            info.AddValue("crossClampPrice", _crossClampPrice, typeof(double));
            info.AddValue("anchorPrice", _anchorPrice, typeof(double));
            info.AddValue("modulePrice", _modulePrice, typeof(double));
            info.AddValue("standPrice", _standPrice, typeof(double));
            info.AddValue("endStandPrice", _endStandPrice, typeof(double));
            info.AddValue("flatRoofProfileRmPrice", _flatRoofProfileRmPrice, typeof(double));
        }
        #endregion // BASICS

        /// <summary>
        /// Adds the page showing the parts list of the plant (under the parent page node when there is one).
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            // With no args, nothing is added and false is returned.
            if (args == null)
                return false;

            PartsListPropertiesPage page = new PartsListPropertiesPage();
            // The page's OnInitDialogPage expects this type as its data and shows nothing for any
            // other type.
            page.SetDataReference(this);
            // The page is nested under the parent node when there is one; otherwise it goes to the
            // top level of the page container.
            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(page);
            else
                args.PageContainer.PageNodes.Add(page);
            // Reaching this point means the page was added.
            return true;
        }

        /// <summary>
        /// Perform the copying of all basic (non-derived) values.
        /// </summary>
        /// <param name="destination">Destination object.</param>
        private void CopyBasicValuesTo(SolarPlantPartsListProperties destination)
        {
            // A field-by-field copy that writes another instance's private fields directly, so no
            // property logic runs.
            destination._midClampPrice = _midClampPrice;
            destination._endClampPrice = _endClampPrice;
            destination._profileRmPrice = _profileRmPrice;
            destination._upperProfileRmPrice = _upperProfileRmPrice;
            destination._crossClampPrice = _crossClampPrice;
            destination._anchorPrice = _anchorPrice;
            destination._modulePrice = _modulePrice;
            destination._standPrice = _standPrice;
            destination._endStandPrice = _endStandPrice;
            destination._flatRoofProfileRmPrice = _flatRoofProfileRmPrice;
        }


        /// <summary>
        /// Liest die Einstellungen aus der Registry
        /// </summary>
        /// <param name="eventArgs"></param>
        /// <returns></returns>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCategory = eventArgs.ConfigCategory;

            // Without a category the prices stay as they are and false is returned.
            if (configCategory == null)
            {
                return false;
            }
            // The current price is passed as the second argument of each GetValue call, which is
            // the value kept when the category has no entry; for example, a missing modulePrice
            // leaves 160 from the constructor in place.
            _anchorPrice = configCategory.GetValue("anchorPrice", _anchorPrice);
            _profileRmPrice = configCategory.GetValue("profileRmPrice", _profileRmPrice);
            _upperProfileRmPrice = configCategory.GetValue("upperProfileRmPrice", _upperProfileRmPrice);
            _midClampPrice = configCategory.GetValue("midClampPrice", _midClampPrice);
            _endClampPrice = configCategory.GetValue("endClampPrice", _endClampPrice);
            _crossClampPrice = configCategory.GetValue("crossClampPrice", _crossClampPrice);
            _modulePrice = configCategory.GetValue("modulePrice", _modulePrice);
            _standPrice = configCategory.GetValue("standPrice", _standPrice);
            _endStandPrice = configCategory.GetValue("endStandPrice", _endStandPrice);
            _flatRoofProfileRmPrice = configCategory.GetValue("flatRoofProfileRmPrice", _flatRoofProfileRmPrice);
            return true;

        }

        /// <summary>
        /// Schreibt die Einstellungen in die Registry
        /// </summary>
        /// <param name="eventArgs"></param>
        /// <returns></returns>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {

            CyConfigCategory configCategory = eventArgs.ConfigCategory;

            if (configCategory == null)
            {
                return false;
            }

            // Uses the same keys as ReadDefaults, so values written here are read back into the
            // same fields.
            configCategory.SetValue("anchorPrice", _anchorPrice);
            configCategory.SetValue("profileRmPrice", _profileRmPrice);
            configCategory.SetValue("upperProfileRmPrice", _upperProfileRmPrice);
            configCategory.SetValue("midClampPrice", _midClampPrice);
            configCategory.SetValue("endClampPrice", _endClampPrice);
            configCategory.SetValue("crossClampPrice", _crossClampPrice);
            configCategory.SetValue("modulePrice", _modulePrice);
            configCategory.SetValue("standPrice", _standPrice);
            configCategory.SetValue("endStandPrice", _endStandPrice);
            configCategory.SetValue("flatRoofProfileRmPrice", _flatRoofProfileRmPrice);
            
            // The return value comes from PersistChanges, so a failed save reports false to the
            // caller.
            return configCategory.Configuration.PersistChanges();
        }

        public PlantPartsList PartsList
        {
            get
            {
                // The cast throws InvalidCastException if the base parts list is of another type;
                // the constructors in this class create it as PlantPartsList.
                return (PlantPartsList)base.PartsList;
            }
        }

    }
}
