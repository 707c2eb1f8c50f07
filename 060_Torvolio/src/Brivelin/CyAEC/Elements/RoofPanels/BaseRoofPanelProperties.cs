/*
 * Holds the editable values every roof panel shares: object file, width, height, depth, depth
 * offset and position type. It also holds the PDF chunk and file info taken from a loaded object
 * file. These values move four ways: through the defaults constructor, through binary streams via
 * GetObjectData and the serialization constructor, through dialog buffering via CopyValuesTo and
 * the copy constructor, and through stored dialog defaults via ReadDefaults and WriteDefaults. The
 * private CopyTo is the one place that copies all eight fields. GetObjectData does not write the
 * PDF chunk or the file info; they come back empty after deserializing until
 * UpdateObjectFileInfoFromSceneNode fills them.
 */
namespace Brivelin.CyAEC.Elements.RoofPanels
{
    using System;
    using System.Globalization;
    using System.Runtime.Serialization;

    using Brivelin.CyCore;
    using Brivelin.CyGUI.Base;
    using Brivelin.CyMath;
    using Brivelin.PrilaZo;
    using Brivelin.PrilaZo.Attributes;
    using Brivelin.PrilaZo.Configuration;
    using Brivelin.PrilaZo.IO;
    using Brivelin.CyVisu.Files;
    using Brivelin.CyVisu.Public;

    #region RoofPanelProperties

    [Serializable]
    public abstract class BaseRoofPanelProperties : AECProperties, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Streams and defaults store this as its int value, so the order of the members must not
        /// change.
        /// </summary>
        public enum RoofPanelPositionType
        {
            OnCladding,
            OnConstruction
        }

        /// <summary>
        /// Subclasses store this as its int value too, so the order of the members must stay fixed.
        /// </summary>
        public enum RoofPanelType
        {
            SolarModule,
            SolarCollector
        }

        #region fields

        protected string objectFile;
        protected double width;
        protected double height;
        protected double depth;
        protected double depthOffset;
        protected RoofPanelPositionType positionType;
        protected FileChunk pdfChunk;
        protected CygFileInfo fileInfo;

        /// <summary>
        /// These keys are shared by the serialization stream and the defaults category; renaming
        /// one means earlier streams and stored defaults are no longer found under it.
        /// </summary>
        const string ObjectFileStr = "ObjectFile";
        const string WidthStr = "Width";
        const string HeightStr = "Height";
        const string DepthStr = "Depth";
        const string DepthOffsetStr = "DepthOffset";
        const string PositionTypeStr = "PositionType";

        #endregion

        #region construction

        /// <summary>
        /// Starts from a 1 × 1 panel that is 0.1 deep, has no offset and lies on the cladding;
        /// ReadDefaults uses the same numbers as fallbacks. strDefaultObjectFile is virtual, so a
        /// subclass override supplies the file here even though the subclass constructor has not
        /// run yet.
        /// </summary>
        protected BaseRoofPanelProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            objectFile = strDefaultObjectFile;

            width = 1.0;
            height = 1.0;
            depth = 0.1;

            depthOffset = 0;

            positionType = RoofPanelPositionType.OnCladding;

            pdfChunk = null;
            fileInfo = null;
        }

        //
        // Copy constructor
        //
        protected BaseRoofPanelProperties(BaseRoofPanelProperties source)
            : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException(nameof(source));

            // Calls this class's private CopyTo, which copies only the fields declared here; a
            // subclass copy constructor copies its own fields afterwards.
            source.CopyTo(this);
        }

        #endregion

        #region serialization

        /// <summary>
        /// Reads the six persistent fields under the keys GetObjectData writes. The PDF chunk and
        /// file info are not in the stream, so they start empty.
        /// </summary>
        protected BaseRoofPanelProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            objectFile = info.GetString(ObjectFileStr);
            width = info.GetDouble(WidthStr);
            height = info.GetDouble(HeightStr);
            depth = info.GetDouble(DepthStr);

            depthOffset = info.GetDouble(DepthOffsetStr);

            // The enum is cast back from the stored int without any range check, so an unknown
            // number is kept as it is.
            positionType = (RoofPanelPositionType) info.GetInt32(PositionTypeStr);

            pdfChunk = null;
            fileInfo = null;
        }

        //// ISerializable

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue(ObjectFileStr, objectFile);
            info.AddValue(WidthStr, width);
            info.AddValue(HeightStr, height);
            info.AddValue(DepthStr, depth);

            info.AddValue(DepthOffsetStr, depthOffset);

            info.AddValue(PositionTypeStr, (int) positionType);
        }

        #endregion

        #region ICyDialogData - Bewegungsdaten / gepufferte Daten

        /// <summary>
        /// Copying onto itself does nothing. A destination of another type is rejected before
        /// anything is copied, so a failed call leaves it unchanged. The base part is copied first,
        /// then the roof panel fields.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException(nameof(destination));
            if (destination == this)
                return;

            BaseRoofPanelProperties clone = destination as BaseRoofPanelProperties;
            if (clone == null)
                throw new BaseArgumentException("Parameter has not type 'BaseRoofPanelProperties'.",
                    nameof(destination));

            // base class
            base.CopyValuesTo(destination);

            CopyTo(clone);
        }

        #endregion

        #region ICyDialogDefaultsProvider
        /// <summary>
        /// Loads each field from the dialog's config category and uses the constructor's value for
        /// any key not stored yet. With no category it returns false and changes nothing. The PDF
        /// chunk and file info are not touched.
        /// </summary>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
                return false;

            objectFile = category.GetValue(ObjectFileStr, strDefaultObjectFile);
            width = category.GetValue(WidthStr, 1.0);
            height = category.GetValue(HeightStr, 1.0);
            depth = category.GetValue(DepthStr, 0.1);
            depthOffset = category.GetValue(DepthOffsetStr, 0.0);
            positionType = (RoofPanelPositionType) category.GetValue(PositionTypeStr, (int)RoofPanelPositionType.OnCladding);

            return true;
        }

        /// <summary>
        /// Stores the same six values under the same keys and returns the result of PersistChanges.
        /// Without a category nothing is written and the result is false.
        /// </summary>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
                return false;

            category.SetValue(ObjectFileStr, objectFile);
            category.SetValue(WidthStr, width);
            category.SetValue(HeightStr, height);
            category.SetValue(DepthStr, depth);
            category.SetValue(DepthOffsetStr, depthOffset);
            category.SetValue(PositionTypeStr, (int) positionType);

            return category.Configuration.PersistChanges();
        }

        #endregion


        #region properties

        /// <summary>
        /// Builds the default entry from a localized resource name after a leading star and
        /// backslash; subclasses override it with their own default object.
        /// </summary>
        internal virtual string strDefaultObjectFile
        {
            get { return String.Format(CultureInfo.CurrentCulture, @"*\{0}", 
                ResourceHelper.GetString("filDefaultRoofPanel")); }
        }

        /// <summary>
        /// Left to subclasses, which decide how the stored objectFile path is resolved and checked.
        /// </summary>
        public abstract string ObjectFile
        {
            get;
            set;
        }

        [AssignableProperty(typeof(ResourceHelper), "strWidth", AssignablePropertyType.Length)]
        public double Width
        {
            get { return width; }
            set { width = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strHeight", AssignablePropertyType.Length)]
        public double Height
        {
            get { return height; }
            set { height = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strDepth", AssignablePropertyType.Length)]
        public double Depth
        {
            get { return depth; }
            set { depth = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strDepthOffset", AssignablePropertyType.Length)]
        public double DepthOffset
        {
            get { return depthOffset; }
            set { depthOffset = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strPositionType", AssignablePropertyType.Length)]
        public RoofPanelPositionType PositionType
        {
            get { return positionType; }
            set { positionType = value; }
        }

        public FileChunk PdfChunk
        {
            get { return pdfChunk; }
            set { pdfChunk = value; }
        }

        public CygFileInfo FileInfo
        {
            get { return fileInfo; }
            set { fileInfo = value; }
        }

        #endregion

        #region operations
        /// <summary>
        /// A null node leaves the previous values untouched. Otherwise both values are cleared
        /// first and every non-visual chunk is scanned, so a file without a PDF or info chunk
        /// leaves them null. If an ID occurs more than once, the last chunk wins.
        /// </summary>
        public void UpdateObjectFileInfoFromSceneNode(ISceneNode loadedObjectFile)
        {
            if (loadedObjectFile == null)
                return;

            pdfChunk = null;
            fileInfo = null;
            foreach (FileChunk chunk in loadedObjectFile.NonVisualChunks)
            {
                if (chunk.ChunkID == BrivelinChunkIDs.CYG_CHUNK_ID_PDF)
                    pdfChunk = chunk;

                if (chunk.ChunkID == BrivelinChunkIDs.CYG_CHUNK_ID_INFO)
                    fileInfo = CygFile.DecodeInfoChunk(chunk);
            }
        }
        #endregion

        #region helpers

        /// <summary>
        /// Copies all eight fields declared here, including the current PDF chunk and file info
        /// references. It calls no base copy, so callers pair it with the base constructor or
        /// base.CopyValuesTo.
        /// </summary>
        void CopyTo(BaseRoofPanelProperties destination)
        {
            destination.objectFile = objectFile;
            destination.width = width;
            destination.height = height;
            destination.depth = depth;
            destination.depthOffset = depthOffset;
            destination.positionType = positionType;

            destination.pdfChunk = pdfChunk;
            destination.fileInfo = fileInfo;
        }

        #endregion
    }

    #endregion
}
