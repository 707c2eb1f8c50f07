/*
 * Adds solar data to the roof panel values: panel type, peak power, a flag set, orientation, slope
 * and slope centre offset. It also serves these values to the property dialog. Every GetObjectData
 * call stamps version 105 and writes all of them. The serialization constructor reads only what
 * each older version carried, and it logs a failed read instead of throwing. When no config
 * category exists, InitDefaults takes the size and panel data from the object file itself. The
 * preview methods build a BaseSolarPanel from these values and show it in the 3D preview, which
 * must first be assigned through Preview3D.
 */
namespace Brivelin.CyAEC.Elements.RoofPanels
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Runtime.Serialization;
    using System.Windows.Forms;

    using Brivelin.CyCore;
    using Brivelin.CyGUI.Base;
    using Brivelin.CyGUI.Base.Tools;
    using Brivelin.CyMath;
    using Brivelin.PrilaZo;
    using Brivelin.PrilaZo.Attributes;
    using Brivelin.PrilaZo.Configuration;
    using Brivelin.PrilaZo.IO;
    using Brivelin.CyVisu.Interactive;
    using Brivelin.CyVisu.Public;
    using Brivelin.Preview;

    #region BaseSolarPanelProperties

    [Serializable]
    [ClassVersion(105)]
    public class BaseSolarPanelProperties : BaseRoofPanelProperties, ICyDialogPageProvider, ICyDialogPreviewProvider
    {
        #region fields

        RoofPanelType panelType;
        double peakPower;
        /// <summary>
        /// Held as bits; IsExternalOffset and HasTransparentPanel each own one flag in it.
        /// </summary>
        SolarPanelFlags panelFlags;
        PanelOrientation orientation;
        /// <summary>
        /// Exposed as SlopeCenterOffest and, together with rotation (exposed as Slope), present in
        /// streams only from version 105.
        /// </summary>
        double slopeOffsetX;
        double rotation;

        /// <summary>
        /// Assigned from outside through Preview3D; while it is null the preview methods return at
        /// once.
        /// </summary>
        BrivelinPreview cyPreview;
        /// <summary>
        /// Created on the first preview call and reused by later ones.
        /// </summary>
        BaseSolarPanel previewPanel;

        /// <summary>
        /// Cache for ExtendedPlantProperties; CopyTo passes it on as well.
        /// </summary>
        IExtendedPlantProperties extProps;

        /// <summary>
        /// GetObjectData writes this as DataVersion; the serialization constructor compares
        /// DataVersion with these numbers to choose what to read.
        /// </summary>
        const int CLASS_VERSION = 105;

        const string PanelTypeStr = "PanelType";
        const string PeakPowerStr = "PeakPower";
        /// <summary>
        /// Only read, and only from version 101 streams.
        /// </summary>
        const string IsExternalOffsetStr = "IsExternalOffset";
        /// <summary>
        /// The lower-case key is used in streams and PanelFlagsStr in the defaults category; the
        /// two are not interchangeable.
        /// </summary>
        const string panelFlagsStr = "panelFlags";
        const string PanelFlagsStr = "PanelFlags";
        const string OrientationStr = "Orientation";
        const string RotationStr = "Rotation";
        /// <summary>
        /// Stream key for slopeOffsetX; the text must match what earlier streams wrote.
        /// </summary>
        const string SlopeCenterOffestXStr = "SlopeCenterOffestX";

        #endregion

        #region construction

        /// <summary>
        /// Parameterless form for a plain BaseSolarPanel with sub type 0.
        /// </summary>
        public BaseSolarPanelProperties()
            : this(typeof(BaseSolarPanel), 0)
        {
        }

        /// <summary>
        /// The defaults are a portrait solar module with zero peak power and no flags; slope and
        /// slope offset stay 0.
        /// </summary>
        public BaseSolarPanelProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            // Initialize type specific members

            panelType = RoofPanelType.SolarModule;

            peakPower = 0;

            panelFlags = SolarPanelFlags.None;

            orientation = PanelOrientation.Portrait;
        }

        //
        // Copy constructor
        //
        public BaseSolarPanelProperties(BaseSolarPanelProperties source)
            :base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException(nameof(source));

            // Copies only the solar fields; the base copy constructor has already copied the
            // shared roof panel fields.
            source.CopyTo(this);
        }

        /// <summary>
        /// Sets the same defaults as the regular constructor first, so any field an older stream
        /// lacks keeps them.
        /// </summary>
        protected BaseSolarPanelProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Initialize type specific members

            panelType = RoofPanelType.SolarModule;

            peakPower = 0;

            panelFlags = SolarPanelFlags.None;

            // Any exception, such as a missing key, is logged and stops the reading. Fields read
            // before it keep their stream values and the rest keep the defaults. Example: a normal
            // version 102 stream sets type, power and flags, and leaves slope and offset at 0.
            try
            {
                // Data added with version 100

                if (DataVersion >= 100)
                {
                    panelType = (RoofPanelType) info.GetInt32(PanelTypeStr);
                    peakPower = info.GetDouble(PeakPowerStr);
                }

                // Data added in version 101

                if (DataVersion == 101)
                {
                    // Only version 101 stored this as its own boolean; from 102 on it is a bit
                    // inside panelFlags, which the next block reads.
                    this.IsExternalOffset = info.GetBoolean(IsExternalOffsetStr);
                }

                // Data added in version 102

                if (DataVersion >= 102)
                {
                    panelFlags = (SolarPanelFlags) info.GetInt32(panelFlagsStr);
                }

                // Data added in version 103

                if (DataVersion >= 103)
                {
                    orientation = (PanelOrientation) info.GetInt32(OrientationStr);
                }

                // Slope and its centre offset are read only from version 105 streams; older ones
                // leave both at 0.
                if (DataVersion >= 105)
                {
                    rotation = info.GetDouble(RotationStr);
                    slopeOffsetX = info.GetDouble(SlopeCenterOffestXStr);
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc);
            }
        }

        #endregion

        #region ICyDialogData

        /// <summary>
        /// Checks for its own type before calling the base version, so a roof panel object that is
        /// not solar is rejected here. The base then copies the AEC and roof panel fields, and
        /// CopyTo copies the solar ones.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException(nameof(destination));
            if (destination == this)
                return;

            BaseSolarPanelProperties clone = destination as BaseSolarPanelProperties;
            if (clone == null)
                throw new BaseArgumentException("Parameter has not type 'BaseSolarPanelProperties'.",
                    nameof(destination));

            // base class
            base.CopyValuesTo(clone);

            CopyTo(clone);
        }

        #endregion

        #region ICyDialogDefaultsProvider

        /// <summary>
        /// Without a config category it falls back to InitDefaults, which may size the panel from
        /// its object file, and still returns false. With a category, the roof panel values are
        /// read first and then the solar ones; slope and slope offset are not part of the defaults.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
            {
                InitDefaults();

                return false;
            }

            base.ReadDefaults(eventArgs);

            this.panelType = (RoofPanelType) category.GetValue(PanelTypeStr, (int) RoofPanelType.SolarModule);
            this.peakPower = category.GetValue(PeakPowerStr, 0d);
            this.panelFlags = (SolarPanelFlags) category.GetValue(PanelFlagsStr, (int) SolarPanelFlags.None);
            this.orientation = (PanelOrientation) category.GetValue(OrientationStr, (int) PanelOrientation.Portrait);

            return true;
        }

        /// <summary>
        /// The base call already persists once. This method persists again after adding the solar
        /// keys and returns that second result.
        /// </summary>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
                return false;

            base.WriteDefaults(eventArgs);

            category.SetValue(PanelTypeStr, (int) panelType);
            category.SetValue(PeakPowerStr, peakPower);
            category.SetValue(PanelFlagsStr, (int) panelFlags);
            category.SetValue(OrientationStr, (object) orientation);

            return category.Configuration.PersistChanges();
        }

        #endregion

        #region ICyDialogPageProvider implementation

        /// <summary>
        /// Wraps the page arguments and raises the adding event, then the added event, so handlers
        /// can insert pages. It returns true whatever the handlers do.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

            // Fire all events
            FireAddingDialogPages(eventArgs);
            FireAddedDialogPages(eventArgs);

            return true;
        }

        #endregion

        #region ICyDialogPreviewProvider implementation

        public BrivelinPreview Preview3D
        {
            get { return cyPreview; }
            set { cyPreview = value; }
        }

        /// <summary>
        /// The panel used for the preview, or null before the first preview call.
        /// </summary>
        public object PreviewObject
        {
            get { return previewPanel; }
        }

        /// <summary>
        /// The first call builds the preview panel from the dialog data objects; later calls push
        /// the current values into it. The resulting geometry replaces the whole preview scene and
        /// ShowAll is called. If no geometry comes back, the scene is left as it was.
        /// </summary>
        public void CreatePreviewObject()
        {
            if (cyPreview == null)
                return;

            if (previewPanel == null)
            {
                previewPanel = new BaseSolarPanel(null, null, null, Vector3.negativeUnitY, DialogDataObjects, true);
            }
            else
            {
                previewPanel.ApplyDataToObject(this, null);
            }

            ISceneNode geometry = previewPanel.GetVisualizationObject();
            if (geometry != null)
            {
                cyPreview.Scene.ClearScene();
                cyPreview.Scene.AddObject(geometry);

                cyPreview.ShowAll();
            }
        }

        /// <summary>
        /// Follows the same path as CreatePreviewObject, but passes the change event to
        /// ApplyDataToObject and ends with Refresh instead of ShowAll.
        /// </summary>
        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            if (cyPreview == null)
                return;

            if (previewPanel == null)
            {
                previewPanel = new BaseSolarPanel(null, null, null, Vector3.negativeUnitY, DialogDataObjects,true);
            }
            else
            {
                previewPanel.ApplyDataToObject(this, eventArgs);
            }

            ISceneNode geometry = previewPanel.GetVisualizationObject();
            if (geometry != null)
            {
                cyPreview.Scene.ClearScene();
                cyPreview.Scene.AddObject(geometry);

                cyPreview.Refresh();
            }
        }

        #endregion

        #region ICloneable

        /// <summary>
        /// Returns a new instance filled by the copy constructor, so it gets both the roof panel
        /// and the solar fields.
        /// </summary>
        public override Object Clone()
        {
            return new BaseSolarPanelProperties(this);
        }

        #endregion

        #region ISerializable

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Stamped before the base writes, so the stream carries version 105 and all six solar
            // values whatever version this object was read from.
            DataVersion = CLASS_VERSION;

            base.GetObjectData(info, context);

            info.AddValue(PanelTypeStr, (int) panelType);
            info.AddValue(PeakPowerStr, peakPower);
            info.AddValue(panelFlagsStr, (int) panelFlags);
            info.AddValue(OrientationStr, (int) orientation);
            info.AddValue(SlopeCenterOffestXStr, slopeOffsetX);
            info.AddValue(RotationStr, rotation);
        }

        #endregion

        #region properties

        [AssignableProperty(typeof(ResourceHelper), "strObjectFile", AssignablePropertyType.Length)]
        public override string ObjectFile
        {
            // The stored path may be relative to the solar panel category's default paths. The
            // getter returns it resolved to an absolute path, or unchanged when that category is
            // missing.
            get
            {
                IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.SolarPanels] ;
                if (category != null)
                {
                    return category.DefaultPaths.GetAbsolutePath(objectFile);
                }
                else
                    return objectFile;
            }

            // Resolves a relative value to an absolute path and stores it only if that file
            // exists, in relative form where GetRelativePath gives one and absolute when it
            // returns null. An empty value or a missing file leaves the stored path unchanged.
            set
            {
                IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.SolarPanels];
                // Without the category, any value is stored as given, with no existence check.
                if (category == null)
                {
                    objectFile = value;

                    return;
                }

                string absPath;
                if (PathListItem.IsRelativePath(value))
                {
                    absPath = category.DefaultPaths.GetAbsolutePath(value);
                }
                else
                    absPath = value;

                if (!string.IsNullOrEmpty(absPath) && File.Exists(absPath))
                {
                    objectFile = category.DefaultPaths.GetRelativePath(absPath);
                    if (objectFile == null)
                        objectFile = absPath;
                }
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strPeakPower", AssignablePropertyType.Length)]
        public double PeakPower
        {
            get { return peakPower; }
            set { peakPower = value; }
        }

        public RoofPanelType PanelType
        {
            get { return panelType; }
            set { panelType = value; }
        }

        /// <summary>
        /// Reads one bit of panelFlags. The private setter sets or clears only that bit and leaves
        /// others, such as TransparentVisu, as they are. Only the deserializer and
        /// Set/RemoveExternalOffset change it.
        /// </summary>
        public bool IsExternalOffset
        {
            get { return FlagSet.AllFlagsSet(panelFlags, SolarPanelFlags.IsExternalOffset); }
            private set
            {
                int flags = (int) panelFlags;
                if (value)
                    FlagSet.SetFlag(ref flags, (int) SolarPanelFlags.IsExternalOffset);
                else
                    FlagSet.RemoveFlag(ref flags, (int) SolarPanelFlags.IsExternalOffset);

                panelFlags = (SolarPanelFlags) flags;
            }
        }

        /// <summary>
        /// Public counterpart for the TransparentVisu bit, with the same single-bit handling.
        /// </summary>
        public bool HasTransparentPanel
        {
            get { return FlagSet.AllFlagsSet(panelFlags, SolarPanelFlags.TransparentVisu); }
            set
            {
                int flags = (int) panelFlags;
                if (value)
                    FlagSet.SetFlag(ref flags, (int) SolarPanelFlags.TransparentVisu);
                else
                    FlagSet.RemoveFlag(ref flags, (int) SolarPanelFlags.TransparentVisu);

                panelFlags = (SolarPanelFlags) flags;
            }
        }

        /// <summary>
        /// Resolves lazily: the parent BaseSolarPlant's ExtendedProps come first, otherwise the
        /// first dialog data object that implements IExtendedPlantProperties. A found value is
        /// cached; while none is found, the search repeats on every get. The setter replaces the
        /// cache, and setting null makes the next get search again.
        /// </summary>
        public IExtendedPlantProperties ExtendedPlantProperties
        {
            get
            {
                if (extProps == null)
                {
                    BaseSolarPlant plant = Parent as BaseSolarPlant;
                    if (plant != null)
                    {
                        extProps = plant.ExtendedProps;
                    }

                    if (extProps == null && DialogDataObjects != null)
                    {
                        foreach (var dialogData in DialogDataObjects)
                        {
                            extProps = dialogData as IExtendedPlantProperties;
                            if (extProps != null)
                                break;
                        }
                    }
                }

                return extProps;
            }

            set { extProps = value; }
        }

        public PanelOrientation Orientation
        {
            get { return orientation; }
            set { orientation = value; }
        }

        /// <summary>
        /// Points the default object at the solar panel resource, so the base constructor already
        /// picks this file.
        /// </summary>
        internal override string strDefaultObjectFile
        {
            get { return String.Format(CultureInfo.CurrentCulture, @"*\{0}",
                ResourceHelper.GetString("filDefaultSolarPanelObject")); }
        }

        /// <summary>
        /// Backed by slopeOffsetX; streamed but not kept in the dialog defaults.
        /// </summary>
        public double SlopeCenterOffest
        {
            get { return slopeOffsetX; }
            set { slopeOffsetX = value; }
        }

        /// <summary>
        /// Backed by the rotation field; streamed under RotationStr but not kept in the dialog
        /// defaults.
        /// </summary>
        public double Slope
        {
            get { return rotation; }
            set { rotation = value; }
        }

        #endregion

        #region operations

        /// <summary>
        /// Sets depthOffset and raises the IsExternalOffset bit in one step; RemoveExternalOffset
        /// undoes both and resets the offset to 0.
        /// </summary>
        public void SetExternalOffset(double offset)
        {
            depthOffset = offset;
            this.IsExternalOffset = true;
        }

        public void RemoveExternalOffset()
        {
            depthOffset = 0;
            this.IsExternalOffset = false;
        }

        #endregion

        #region helpers

        /// <summary>
        /// Copies the solar fields and the cached extProps reference; the base class's own CopyTo
        /// handles the shared roof panel fields.
        /// </summary>
        void CopyTo(BaseSolarPanelProperties destination)
        {
            destination.panelType = panelType;
            destination.peakPower = peakPower;
            destination.panelFlags = panelFlags;
            destination.orientation = orientation;
            destination.slopeOffsetX = slopeOffsetX;
            destination.rotation = rotation;
            destination.extProps = extProps;
        }

        #endregion

        /// <summary>
        /// Runs only while width and height still equal the constructor's 1.0 and the object file
        /// exists, so sizes already set are kept. Example: with a width of 1.2 it returns at once.
        /// </summary>
        void InitDefaults()
        {
            if (!Util.NearEqual(width, 1))
                return;

            if (!Util.NearEqual(height, 1))
                return;

            string objectFile = ObjectFile;
            if (string.IsNullOrEmpty(objectFile) || !File.Exists(objectFile))
                return;

            // Loaded only to read its data, and disposed at the end of this block.
            ISceneNode node = SceneManager.LoadSceneNode(objectFile);
            if (node != null)
            {
                Vector3 extents = node.GetWorldExtends();
                // Sizes are taken only when x and z are non-zero. Extents x, y and z become width,
                // height and depth, each passed through Util.Round with 4.
                if (extents != null && !Util.NearZero(extents.x) && !Util.NearZero(extents.z))
                {
                    this.width = Util.Round(extents.x, 4);
                    this.height = Util.Round(extents.y, 4);
                    this.depth = Util.Round(extents.z, 4);
                }

                // Panel type, peak power and position come from the roof panel chunk when the file
                // has one; otherwise the current values stay.
                BaseRoofPanelContour chunkRead = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(node);
                if (chunkRead != null)
                {
                    this.panelType = chunkRead.PanelType;
                    this.peakPower = chunkRead.PeakPower;
                    this.positionType = chunkRead.PositionType;
                }
                // Also refreshes the PDF chunk and file info before the node is disposed.
                UpdateObjectFileInfoFromSceneNode(node);

                SceneManager.DisposeSceneNode(node);
            }
        }
    }

    #endregion

}
