using System;
using System.IO;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    /// <summary>
    /// Base class for solar panel properties.
    /// </summary>
    [Serializable]
    [ClassVersion(105)]
    public class BaseSolarPanelProperties :
        BaseRoofPanelProperties,
        ICyDialogPageProvider,
        ICyDialogPreviewProvider
    {
        #region private fields

        /// <summary>
        /// Stored bit flags; IsExternalOffset and HasTransparentPanel read and write single bits of
        /// this value, so the two settings share one serialized integer.
        /// </summary>
        private RoofPanelType m_panelType;
        private double m_peakPower;
        private SolarPanelFlags m_panelFlags;
        private PanelOrientation m_Orientation;
        private TorvolioPreview m_preview3D;
        private BaseSolarPanel m_previewObject;
        private IExtendedPlantProperties m_extendedPlantProperties;
        /// <summary>
        /// Holds the value exposed as SlopeCenterOffest and is serialized as "SlopeCenterOffestX";
        /// renaming the key would stop older saved data from loading this value.
        /// </summary>
        private double m_SlopeCenterOffestX;
        /// <summary>
        /// Exposed through the Slope property and serialized as "Rotation"; the field name and the
        /// property name differ, but both refer to this one value.
        /// </summary>
        private double m_Rotation;

        #endregion private fields

        #region constants

        /// <summary>
        /// Written into DataVersion before every save and compared against on load; raise it
        /// whenever a new serialized key is added, and add a matching version check in the
        /// deserializing constructor.
        /// </summary>
        private const int m_dataVersion = 105;

        #endregion constants

        #region constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseSolarPanelProperties"/> class.
        /// </summary>
        public BaseSolarPanelProperties()
            : this(typeof(BaseSolarPanel), 0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseSolarPanelProperties"/> class.
        /// </summary>
        /// <param name="baseObjectType">Base type of the object.</param>
        /// <param name="subType">Subtype identifier of the target object.</param>
        public BaseSolarPanelProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            m_panelType = RoofPanelType.SolarModule;
            m_peakPower = 0.0;
            m_panelFlags = SolarPanelFlags.None;
            m_Orientation = PanelOrientation.Portrait;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseSolarPanelProperties"/> class, copying the specified source.
        /// </summary>
        /// <param name="source">Source object to copy the properties of.</param>
        /// <exception cref="BaseArgumentNullException">If parameter 'source' is null.</exception>
        public BaseSolarPanelProperties(BaseSolarPanelProperties source)
            : base(source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            // Only this class's fields are copied here; the base constructor has already copied
            // the shared roof panel fields.
            source.copyValues(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseSolarPanelProperties"/> class using data from
        /// a <see cref="SerializationInfo" /> structure.
        /// </summary>
        /// <param name="info">Serialized information.</param>
        /// <param name="context">Serializing context.</param>
        protected BaseSolarPanelProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Defaults are set first so that data saved under an older version, which lacks newer
            // keys, still yields a defined state; orientation and the slope fields keep their type
            // defaults (Portrait being the enum's zero value only if it is declared so).
            m_panelType = RoofPanelType.SolarModule;
            m_peakPower = 0.0;
            m_panelFlags = SolarPanelFlags.None;

            // A missing key or a bad cast is logged and not rethrown, so a partially read object
            // is still built; fields read before the failure keep their loaded values and the rest
            // keep their defaults.
            try
            {
                if (DataVersion >= 100)
                {
                    m_panelType = (RoofPanelType)info.GetInt32("PanelType");
                    m_peakPower = info.GetDouble("PeakPower");
                }
                // Version 101 alone stored the external offset as a separate boolean; from 102 on
                // it is a bit inside "panelFlags", which the next block reads.
                if (DataVersion == 101)
                {
                    IsExternalOffset = info.GetBoolean("IsExternalOffset");
                }
                if (DataVersion >= 102)
                {
                    // The key is lower case "panelFlags" here and in GetObjectData, but
                    // "PanelFlags" in the configuration defaults; these are separate stores, and
                    // each key must keep its current spelling.
                    m_panelFlags = (SolarPanelFlags)info.GetInt32("panelFlags");
                }
                if (DataVersion >= 103)
                {
                    m_Orientation = (PanelOrientation)info.GetInt32("Orientation");
                }
                // Version 104 adds no keys here, so data saved under 104 loads with rotation and
                // slope offset still at zero.
                if (DataVersion >= 105)
                {
                    m_Rotation = info.GetDouble("Rotation");
                    m_SlopeCenterOffestX = info.GetDouble("SlopeCenterOffestX");
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        #endregion constructors

        #region methods

        /// <summary>
        /// Copies the values of this instance to the specified destination.
        /// </summary>
        /// <param name="destination">Destination to copy the values to.</param>
        /// <exception cref="BaseArgumentNullException">If parameter 'destination' is null.</exception>
        /// <exception cref="BaseArgumentException">If parameter 'destination' has invalid type.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            else if (destination == this)
            {
                // Copying onto itself is a no-op, which also avoids running the base copy on the
                // same instance.
                return;
            }

            BaseSolarPanelProperties pdst = destination as BaseSolarPanelProperties;
            if (pdst == null)
            {
                throw new BaseArgumentException("Parameter has not type 'BaseSolarPanelProperties'.", "destination");
            }

            // The base values are copied first; copyValues then overwrites only the solar-specific
            // fields.
            base.CopyValuesTo(pdst);

            copyValues(pdst);
        }

        /// <summary>
        /// Reads the default values from the configuration.
        /// </summary>
        /// <param name="eventArgs">Event arguments for the event.</param>
        /// <returns>True if the values were read successfully.</returns>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory catConfig = eventArgs.ConfigCategory;
            if (catConfig == null)
            {
                // When there is no configuration category, values can be filled in from the
                // panel's model file instead; that method returns early unless width and height
                // are still at the 1.0 constructor defaults.
                preventUncorrectValuesFromNCStruct();
                return false;
            }

            // The base ReadDefaults is called after the null check, so with a null category
            // neither the base fields nor the solar fields are read.
            base.ReadDefaults(eventArgs);

            // Missing keys fall back to the same values the constructor uses, so reading an empty
            // category gives the same result as a new instance.
            m_panelType = (RoofPanelType)catConfig.GetValue<int>("PanelType", (int)RoofPanelType.SolarModule);
            m_peakPower = catConfig.GetValue<double>("PeakPower", 0.0);
            m_panelFlags = (SolarPanelFlags)catConfig.GetValue<int>("PanelFlags", (int)SolarPanelFlags.None);
            m_Orientation = (PanelOrientation)catConfig.GetValue<int>("Orientation", (int)PanelOrientation.Portrait);
            return true;
        }

        /// <summary>
        /// Writes the default values into the configuration.
        /// </summary>
        /// <param name="eventArgs">Event arguments for the event.</param>
        /// <returns>True if the values were written successfully.</returns>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory catConfig = eventArgs.ConfigCategory;
            if (catConfig == null)
            {
                return false;
            }

            base.WriteDefaults(eventArgs);

            catConfig.SetValue("PanelType", (int)m_panelType);
            catConfig.SetValue("PeakPower", m_peakPower);
            catConfig.SetValue("PanelFlags", (int)m_panelFlags);
            // Orientation is passed as the enum itself, while ReadDefaults reads it back as an
            // int; if you change either side, keep the stored form readable by GetValue<int>.
            catConfig.SetValue("Orientation", m_Orientation);

            // Only the result of persisting the changes is returned, not the return value of the
            // base WriteDefaults call.
            return catConfig.Configuration.PersistChanges();
        }

        /// <summary>
        /// Called to add dialog pages to the dialog.
        /// </summary>
        /// <param name="args">Event arguments.</param>
        /// <returns>True if the pages were added successfully.</returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
            
            // The adding event is fired before the added event, so listeners see the same
            // arguments in that order; this class adds no pages of its own.
            FireAddingDialogPages(eventArgs);
            FireAddedDialogPages(eventArgs);

            return true;
        }

        #endregion methods

        #region private methods

        private void copyValues(BaseSolarPanelProperties rdst)
        {
            rdst.m_panelType = m_panelType;
            rdst.m_peakPower = m_peakPower;
            rdst.m_panelFlags = m_panelFlags;
            rdst.m_Orientation = m_Orientation;
            rdst.m_SlopeCenterOffestX = m_SlopeCenterOffestX;
            rdst.m_Rotation = m_Rotation;
            // Only the reference is copied, so the source and the destination share the same
            // extended plant properties object.
            rdst.m_extendedPlantProperties = m_extendedPlantProperties;
        }

        private void preventUncorrectValuesFromNCStruct()
        {
            // This runs only while width and height both still equal the 1.0 default, so sizes
            // that were set explicitly are never replaced by the model's extents.
            if (Util.NearEqual(width, 1.0) == false ||
                Util.NearEqual(height, 1.0) == false)
            {
                return;
            }

            string panelFilePath = this.ObjectFile;
            if (String.IsNullOrEmpty(panelFilePath) == true ||
                File.Exists(panelFilePath) == false)
            {
                return;
            }

            ISceneNode node = null;
            node = SceneManager.LoadSceneNode(panelFilePath);
            if (node != null)
            {
                Vector3 extends = null;
                extends = node.GetWorldExtends();
                if (extends != null)
                {
                    // Extents are applied only when x and z are non-zero; y is not checked, so a
                    // model that is flat in y still sets height to 0 after rounding.
                    if (Util.NearZero(extends.x) == false &&
                        Util.NearZero(extends.z) == false)
                    {
                        // Extents are rounded to four decimals, for example 1.65432 becomes
                        // 1.6543.
                        width = Util.Round(extends.x, 4);
                        height = Util.Round(extends.y, 4);
                        depth = Util.Round(extends.z, 4);
                    }
                }

                BaseRoofPanelContour panelContour = null;
                panelContour = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(node);
                if (panelContour != null)
                {
                    // The panel type, peak power and position type come from the roof panel chunk
                    // in the model file, when one is present, and overwrite the values currently
                    // held.
                    m_panelType = panelContour.PanelType;
                    m_peakPower = panelContour.PeakPower;
                    positionType = panelContour.PositionType;
                }

                this.UpdateObjectFileInfoFromSceneNode(node);

                // The node is loaded here just to read its values and is released here, so none of
                // the values kept from it refer to the node.
                SceneManager.DisposeSceneNode(node);
            }
        }

        #endregion private methods

        #region properties

        /// <summary>
        /// Gets or sets the preview.
        /// </summary>
        /// <value>The preview.</value>
        public TorvolioPreview Preview3D
        {
            get
            {
                return m_preview3D;
            }
            set
            {
                m_preview3D = value;
            }
        }

        /// <summary>
        /// Gets the preview object.
        /// </summary>
        /// <value>The preview object.</value>
        public object PreviewObject
        {
            get
            {
                return m_previewObject;
            }
        }

        /// <summary>
        /// Creates a preview of the object.
        /// </summary>
        public void CreatePreviewObject()
        {
            if (m_preview3D != null)
            {
                if (m_previewObject == null)
                {
                    // On first use the preview panel is built from the dialog data objects; later
                    // calls apply this instance's current values to the same panel instead.
                    m_previewObject = new BaseSolarPanel(null, null, null, Vector3.negativeUnitY, this.DialogDataObjects, true);
                }
                else
                {
                    m_previewObject.ApplyDataToObject(this, null);
                }

                ISceneNode previewObject = m_previewObject.GetVisualizationObject();
                if (previewObject != null)
                {
                    // The scene is cleared before the new visualization is added, so the preview
                    // never shows two panels at once.
                    m_preview3D.Scene.ClearScene();
                    m_preview3D.Scene.AddObject(previewObject);
                    m_preview3D.ShowAll();
                }
            }
        }

        /// <summary>
        /// Updates the preview object.
        /// </summary>
        /// <param name="eventArgs">Event arguments for the change event.</param>
        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            if (m_preview3D != null)
            {
                if (m_previewObject == null)
                {
                    // This mirrors CreatePreviewObject, but the change event arguments are passed
                    // on and the preview refreshes instead of calling ShowAll.
                    m_previewObject = new BaseSolarPanel(null, null, null, Vector3.negativeUnitY, DialogDataObjects, true);
                }
                else
                {
                    m_previewObject.ApplyDataToObject(this, eventArgs);
                }

                ISceneNode previewObject = m_previewObject.GetVisualizationObject();
                if (previewObject != null)
                {
                    m_preview3D.Scene.ClearScene();
                    m_preview3D.Scene.AddObject(previewObject);
                    m_preview3D.Refresh();
                }
            }
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>The clone of the object.</returns>
        public override object Clone()
        {
            return new BaseSolarPanelProperties(this);
        }

        /// <summary>
        /// Sets object data in a <see cref="SerializationInfo" /> structure.
        /// </summary>
        /// <param name="info">Serialized information.</param>
        /// <param name="context">Serializing context.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // DataVersion is stamped with the current version before the base serializes it, so
            // the saved data always claims version 105.
            this.DataVersion = m_dataVersion;

            base.GetObjectData(info, context);

            info.AddValue("PanelType", (int)m_panelType);
            info.AddValue("PeakPower", m_peakPower);
            info.AddValue("panelFlags", (int)m_panelFlags);
            info.AddValue("Orientation", (int)m_Orientation);
            // These keys are read back only when the data version is at least 105.
            info.AddValue("SlopeCenterOffestX", m_SlopeCenterOffestX);
            info.AddValue("Rotation", m_Rotation);
        }

        /// <summary>
        /// Gets the file of the solar panel object.
        /// </summary>
        /// <value>The file of the solar panel object.</value>
        [AssignableProperty(typeof(ResourceHelper), "strObjectFile", AssignablePropertyType.Required)]
        public override string ObjectFile
        {
            get
            {
                IFileTypeCategory fileTypeCat = IOManager.IOCategories[AECCategoryType.SolarPanels];
                if (fileTypeCat != null)
                {
                    // The stored path may be relative to the solar panel search paths; the getter
                    // always returns it resolved through those paths whenever the category exists.
                    return fileTypeCat.DefaultPaths.GetAbsolutePath(objectFile);
                }

                return objectFile;
            }
            set
            {
                IFileTypeCategory fileTypeCat = IOManager.IOCategories[AECCategoryType.SolarPanels];
                if (fileTypeCat == null)
                {
                    objectFile = value;
                    return;
                }

                string absPath;
                if (PathListItem.IsRelativePath(value) == true)
                {
                    absPath = fileTypeCat.DefaultPaths.GetAbsolutePath(value);
                }
                else
                {
                    absPath = value;
                }

                // A value that is empty or names a file that does not exist is silently ignored,
                // and the previous object file is kept.
                if (String.IsNullOrEmpty(absPath) == false &&
                    File.Exists(absPath) == true)
                {
                    // The file is stored relative to the default paths when possible; if no
                    // relative form exists, the absolute path is stored instead.
                    objectFile = fileTypeCat.DefaultPaths.GetRelativePath(absPath);
                    if (objectFile == null)
                    {
                        objectFile = absPath;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the peak PowerW.
        /// </summary>
        /// <value>The peak power.</value>
        [AssignableProperty(typeof(ResourceHelper), "strPeakPower", AssignablePropertyType.Required)]
        public double PeakPower
        {
            get
            {
                return m_peakPower;
            }
            set
            {
                m_peakPower = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of the panel.
        /// </summary>
        /// <value>The type of the panel.</value>
        public RoofPanelType PanelType
        {
            get
            {
                return m_panelType;
            }
            set
            {
                m_panelType = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the object uses an external depth offset.
        /// </summary>
        /// <value>True if the solar panel snapper is calculated to the outer side.</value>
        public bool IsExternalOffset
        {
            get
            {
                return FlagSet.AllFlagsSet(m_panelFlags, SolarPanelFlags.IsExternalOffset);
            }
            // The setter is private; callers set this flag through SetExternalOffset or
            // RemoveExternalOffset, which also set the depth offset.
            private set
            {
                int iPanelFlags = (int)m_panelFlags;
                if (value == true)
                {
                    FlagSet.SetFlag(ref iPanelFlags, (int)SolarPanelFlags.IsExternalOffset);
                }
                else
                {
                    FlagSet.RemoveFlag(ref iPanelFlags, (int)SolarPanelFlags.IsExternalOffset);
                }
                m_panelFlags = (SolarPanelFlags)iPanelFlags;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the panel is transparent.
        /// </summary>
        /// <value>True if the panel is transparent.</value>
        public bool HasTransparentPanel
        {
            get
            {
                return FlagSet.AllFlagsSet(m_panelFlags, SolarPanelFlags.TransparentVisu);
            }
            set
            {
                int iPanelFlags = (int)m_panelFlags;
                if (value == true)
                {
                    FlagSet.SetFlag(ref iPanelFlags, (int)SolarPanelFlags.TransparentVisu);
                }
                else
                {
                    FlagSet.RemoveFlag(ref iPanelFlags, (int)SolarPanelFlags.TransparentVisu);
                }
                m_panelFlags = (SolarPanelFlags)iPanelFlags;
            }
        }

        /// <summary>
        /// Gets or sets the extended plant properties.
        /// </summary>
        /// <value>The extended plant properties.</value>
        public IExtendedPlantProperties ExtendedPlantProperties
        {
            get
            {
                // The value is resolved lazily: first from a BaseSolarPlant parent, then from the
                // first dialog data object that implements the interface. Once found, it is
                // cached; a null result is looked up again on the next access.
                if (m_extendedPlantProperties == null)
                {
                    BaseSolarPlant baseSolarPlant = this.Parent as BaseSolarPlant;
                    if (baseSolarPlant != null)
                    {
                        m_extendedPlantProperties = baseSolarPlant.ExtendedProps;
                    }

                    if (m_extendedPlantProperties == null && this.DialogDataObjects != null)
                    {
                        foreach (Object dataObj in this.DialogDataObjects)
                        {
                            m_extendedPlantProperties = dataObj as IExtendedPlantProperties;
                            if (m_extendedPlantProperties != null)
                            {
                                break;
                            }
                        }
                    }
                }

                return m_extendedPlantProperties;
            }
            set
            {
                m_extendedPlantProperties = value;
            }
        }

        public PanelOrientation Orientation
        {
            get
            {
                return m_Orientation;
            }
            set
            {
                m_Orientation = value;
            }
        }

        #endregion properties

        #region internal properties

        internal override string DefaultObjectFile
        {
            get
            {
                // The "*\\" prefix marks a pattern rather than a concrete path, unlike the solar
                // default read by the base class.
                return "*\\" + ResourceHelper.GetString("filDefaultSolarPanelObject");
            }
        }

        /// <summary>
        /// Gets or sets the slope center offest.
        /// </summary>
        /// <value>The slope center offest.</value>
        public double SlopeCenterOffest
        {
            get
            {
                return m_SlopeCenterOffestX;
            }
            set
            {
                m_SlopeCenterOffestX = value;
            }
        }

        /// <summary>
        /// Gets or sets the slope.
        /// </summary>
        /// <value>The slope.</value>
        public double Slope
        {
            get
            {
                return m_Rotation;
            }
            set
            {
                m_Rotation = value;
            }
        }

        #endregion internal properties

        #region public methods

        /// <summary>
        /// Sets the calculated external offset
        /// </summary>
        /// <param name="offset"></param>
        public void SetExternalOffset(double offset)
        {
            // The depth offset and the flag are always changed together, so IsExternalOffset is
            // true only while a computed offset is in place.
            this.depthOffset = offset;
            this.IsExternalOffset = true;
        }

        /// <summary>
        /// Removes the external offset.
        /// </summary>
        public void RemoveExternalOffset()
        {
            this.depthOffset = 0.0;
            this.IsExternalOffset = false;
        }

        #endregion public methods
    }
}
