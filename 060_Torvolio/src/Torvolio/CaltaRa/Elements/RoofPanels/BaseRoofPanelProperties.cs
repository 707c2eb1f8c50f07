using System;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    /// <summary>
    /// Base class for roof panels.
    /// </summary>
    [Serializable]
    public abstract class BaseRoofPanelProperties :
        AECProperties,
        ICyDialogDefaultsProvider
    {
        #region enumerations

        /// <summary>
        /// Defines the positioning type of roof panels
        /// </summary>
        public enum RoofPanelPositionType
        {
            OnCladding = 0,
            OnConstruction = 1,
            // The callers name these; each has its own value.
            OnRoof,
        }

        /// <summary>
        /// Defines the types of roof panels
        /// </summary>
        public enum RoofPanelType
        {
            SolarModule = 0,
            SolarCollector = 1,
            // The callers name these; each has its own value.
            PV, SolarPanel, Standard,
        }

        #endregion enumerations

        #region private fields

        /// <summary>
        /// Holds the path as stored, possibly relative; the ObjectFile property of a derived class
        /// controls how it is resolved and assigned.
        /// </summary>
        protected string objectFile;
        protected double width;
        protected double height;
        protected double depth;
        protected double depthOffset;
        protected RoofPanelPositionType positionType;
        /// <summary>
        /// The PDF chunk and file info are filled only from a loaded scene node; they are never
        /// serialized and are reset to null when deserialized.
        /// </summary>
        protected FileChunk pdfChunk;
        protected CygFileInfo fileInfo;

        #endregion private fields

        #region constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseRoofPanelProperties"/> class.
        /// </summary>
        /// <param name="baseObjectType">Base type of the object.</param>
        /// <param name="subType">Subtype identifier of the target object.</param>
        protected BaseRoofPanelProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            // DefaultObjectFile is virtual, so here it is called from the base constructor before
            // the derived constructor has run; an override must not rely on derived fields.
            this.objectFile = DefaultObjectFile;
            this.width = 1.0;
            this.height = 1.0;
            // These numbers match the fallback values in ReadDefaults; keep both in step, because
            // the solar class checks for the exact 1.0 size to decide whether to read sizes from
            // the model.
            this.depth = 0.1;
            this.depthOffset = 0.0;
            this.positionType = RoofPanelPositionType.OnCladding;
            this.pdfChunk = null;
            this.fileInfo = null;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseRoofPanelProperties"/> class, copying the specified source.
        /// </summary>
        /// <param name="source">Source to copy the properties of.</param>
        /// <exception cref="BaseArgumentNullException">If parameter 'source' is null.</exception>
        protected BaseRoofPanelProperties(BaseRoofPanelProperties source)
            : base(source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            source.copyValues(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseRoofPanelProperties"/> class using data from
        /// a <see cref="SerializationInfo" /> structure.
        /// </summary>
        /// <param name="info">Serialized information.</param>
        /// <param name="context">Serializing context.</param>
        protected BaseRoofPanelProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // This format has no version check, so all six keys must be present in every stream
            // this class has ever written.
            this.objectFile = info.GetString("ObjectFile");
            this.width = info.GetDouble("Width");
            this.height = info.GetDouble("Height");
            this.depth = info.GetDouble("Depth");
            this.depthOffset = info.GetDouble("DepthOffset");
            this.positionType = (RoofPanelPositionType)info.GetInt32("PositionType");
            this.pdfChunk = null;
            this.fileInfo = null;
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
                return;
            }

            BaseRoofPanelProperties rdst = destination as BaseRoofPanelProperties;
            if (rdst == null)
            {
                throw new BaseArgumentException("Parameter has not type 'BaseRoofPanelProperties'.", "destination");
            }

            // This calls the base copy with the original destination argument; rdst is the same
            // object, cast for copyValues.
            base.CopyValuesTo(destination);

            copyValues(rdst);
        }

        /// <summary>
        /// Reads the default values from the configuration.
        /// </summary>
        /// <param name="eventArgs">Event arguments for the event.</param>
        /// <returns>True if the values were read successfully.</returns>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory catConfig = eventArgs.ConfigCategory;
            if (catConfig == null)
            {
                return false;
            }

            this.objectFile = catConfig.GetValue<string>("ObjectFile", DefaultObjectFile);
            this.width = catConfig.GetValue<double>("Width", 1.0);
            this.height = catConfig.GetValue<double>("Height", 1.0);
            this.depth = catConfig.GetValue<double>("Depth", 0.1);
            this.depthOffset = catConfig.GetValue<double>("DepthOffset", 0.0);
            this.positionType = (RoofPanelPositionType)catConfig.GetValue<int>("PositionType", (int)RoofPanelPositionType.OnCladding);

            return true;
        }

        /// <summary>
        /// Writes the default values into the configuration.
        /// </summary>
        /// <param name="eventArgs">Event arguments for the event.</param>
        /// <returns>True if the values were written successfully.</returns>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory catConfig = eventArgs.ConfigCategory;
            if (catConfig == null)
            {
                return false;
            }

            catConfig.SetValue("ObjectFile", this.objectFile);
            catConfig.SetValue("Width", width);
            catConfig.SetValue("Height", height);
            catConfig.SetValue("Depth", depth);
            catConfig.SetValue("DepthOffset", depthOffset);
            catConfig.SetValue("PositionType", (int)positionType);

            return catConfig.Configuration.PersistChanges();
        }

        /// <summary>
        /// Sets object data in a <see cref="SerializationInfo" /> structure.
        /// </summary>
        /// <param name="info">Serialized information.</param>
        /// <param name="context">Serializing context.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("ObjectFile", this.objectFile);
            info.AddValue("Width", this.width);
            info.AddValue("Height", this.height);
            info.AddValue("Depth", this.depth);
            info.AddValue("DepthOffset", this.depthOffset);
            info.AddValue("PositionType", (int)positionType);
        }

        #endregion methods

        #region private methods

        private void copyValues(BaseRoofPanelProperties rdst)
        {
            rdst.objectFile = this.objectFile;
            rdst.width = this.width;
            rdst.height = this.height;
            rdst.depth = this.depth;
            rdst.depthOffset = this.depthOffset;
            rdst.positionType = this.positionType;
            // Only references are copied, so the copies share the same chunk and file info
            // objects.
            rdst.pdfChunk = this.pdfChunk;
            rdst.fileInfo = this.fileInfo;
        }

        #endregion private methods

        #region internal properties

        /// <summary>
        /// Gets the default object file pattern.
        /// </summary>
        /// <value>The default object file pattern.</value>
        internal virtual string DefaultObjectFile
        {
            get
            {
                return "*\\" + ResourceHelper.GetString("filDefaultRoofPanel");
            }
        }

        #endregion internal properties

        #region properties

        /// <summary>
        /// Gets or sets the file of the roof panel object.
        /// </summary>
        /// <value>The file of the roof panel object.</value>
        public abstract string ObjectFile
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the width.
        /// </summary>
        /// <value>The width.</value>
        [AssignableProperty(typeof(ResourceHelper), "strWidth", AssignablePropertyType.Required)]
        public double Width
        {
            get
            {
                return this.width;
            }
            set
            {
                this.width = value;
            }
        }

        /// <summary>
        /// Gets or sets the height.
        /// </summary>
        /// <value>The height.</value>
        [AssignableProperty(typeof(ResourceHelper), "strHeight", AssignablePropertyType.Required)]
        public double Height
        {
            get
            {
                return this.height;
            }
            set
            {
                this.height = value;
            }
        }

        /// <summary>
        /// Gets or sets the depth.
        /// </summary>
        /// <value>The depth.</value>
        [AssignableProperty(typeof(ResourceHelper), "strDepth", AssignablePropertyType.Required)]
        public double Depth
        {
            get
            {
                return this.depth;
            }
            set
            {
                this.depth = value;
            }
        }

        /// <summary>
        /// Gets or sets the depth offset.
        /// </summary>
        /// <value>The depth offset.</value>
        [AssignableProperty(typeof(ResourceHelper), "strDepthOffset", AssignablePropertyType.Required)]
        public double DepthOffset
        {
            get
            {
                return this.depthOffset;
            }
            set
            {
                this.depthOffset = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of the position.
        /// </summary>
        /// <value>The type of the position.</value>
        [AssignableProperty(typeof(ResourceHelper), "strPositionType", AssignablePropertyType.Required)]
        public RoofPanelPositionType PositionType
        {
            get
            {
                return this.positionType;
            }
            set
            {
                this.positionType = value;
            }
        }

        /// <summary>
        /// Gets or sets the PDF chunk.
        /// </summary>
        /// <value>The PDF chunk.</value>
        public FileChunk PdfChunk
        {
            get
            {
                return this.pdfChunk;
            }
            set
            {
                this.pdfChunk = value;
            }
        }

        /// <summary>
        /// Gets or sets the file info.
        /// </summary>
        /// <value>The file info.</value>
        public CygFileInfo FileInfo
        {
            get
            {
                return this.fileInfo;
            }
            set
            {
                this.fileInfo = value;
            }
        }

        #endregion properties

        #region public methods

        /// <summary>
        /// Updates the object file info from scene node.
        /// </summary>
        /// <param name="loadedObjectFile">The loaded object file.</param>
        public void UpdateObjectFileInfoFromSceneNode(ISceneNode loadedObjectFile)
        {
            if (loadedObjectFile == null)
            {
                return;
            }

            // Both are cleared first, so a node that lacks either chunk leaves that value null
            // instead of a stale one; if a chunk type occurs more than once, the last one wins.
            this.pdfChunk = null;
            this.fileInfo = null;

            foreach (FileChunk chunk in loadedObjectFile.NonVisualChunks)
            {
                if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PDF)
                {
                    this.pdfChunk = chunk;
                }
                if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
                {
                    this.fileInfo = CygFile.DecodeInfoChunk(chunk);
                }
            }
        }

        #endregion public methods
    }
}
