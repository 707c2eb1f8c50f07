using System;
using System.Runtime.Serialization;
using System.IO;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CySolid;
using Torvolio.CyVisu;
using Torvolio.CyCore;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCatalog;
using Torvolio.CaltaRa.Elements.Profile;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{        
    /// <summary>
    /// This class allows to create a roof mounting construction.
    /// </summary>
    [Serializable]
    public class RoofMountingData : UniqueObject<string>, ICopyable<RoofMountingData>
    {
        /// <summary>
        /// Serialization version of the current data format.
        /// </summary>
        private const byte currentSerializationVersion = 9;
        /// <summary>
        /// Serialization version of the loaded data.
        /// </summary>
        private readonly byte serializationVersion = 9;
        #region default _values
        private const double def_DistanceRatioHori = 0.5;
        private const double def_DistanceRatioVert = 0.5;
        private const double def_MinExtensionHori = 0.1;
        private const double def_MinExtensionVert = 0.1;
        private const double def_MaxExtensionHori = 1.5;
        private const double def_MaxExtensionVert = 2.0;
        private const double def_MaxAnchorExtension = 0.3;
        private const double def_MaxPanelExtensionHori = 0.5;
        private const double def_MaxPanelExtensionVert = 0.5;
        private const double def_AnchorHeight = 0.5 * 0.24;
        private const SolarMountingFlags defMountingFlags = SolarMountingFlags.ProfileHorizontalTop | SolarMountingFlags.MountedOnVerticalAxes;
        private const int def_paramCount = 0;
        #endregion
        private string name;
        private string comment;
        private string fileH;
        private string fileHLower;
        private string fileV;
        private string fileEndClamp;
        private string fileMidClamp;
        private string fileRailClamp;
        private string fileRoofHook;
        private string fileShim;
        private Vector3 ecOffset;
        private Vector3 mcOffset;
        private Vector3 rcOffset;
        private Vector3 roOffset;
        private Vector3 shimOffset;
        private Vector3 offsetH;
        private Vector3 offsetV;
        /// <summary>
        /// Current distance ratio between left and right mounting line.
        /// </summary>
        private double drH;
        /// <summary>
        /// Curent distance ratio between lower profile (left) and upper profile (right).
        /// </summary>
        private double drV;
        /// <summary>
        /// The minimal horizontal extension of the solar module.
        /// </summary>
        private double extMinH;
        /// <summary>
        /// The minimal vertical extension of the solar module.
        /// </summary>
        private double extMinV;
        /// <summary>
        /// The maximal horizontal distance between two anchors.
        /// </summary>
        private double anchorDistH; 
        /// <summary>
        /// The maximal vertical distance between two anchors.
        /// </summary>
        private double anchorDistV;
        /// <summary>
        /// The maximal distance between the outer anchors and the module side.
        /// </summary>
        private double extHook;
        /// <summary>
        /// Mounting profile data for the horizontal mounting profile.
        /// </summary>
        private RoofMountingProfile profileDataH;
        /// <summary>
        /// Alternative horizontal mounting profile data for the lower region of the mounting.
        /// </summary>
        private RoofMountingProfile profileDataHLower;
        /// <summary>
        /// Mounting profile data for the vertical mounting profile.
        /// </summary>
        private RoofMountingProfile profileDataV;
        /// <summary>
        /// Profile of the horizontal mounting construction.
        /// </summary>
        private Torvolio.CyMath.Geo2D.Profile2 profileH;
        /// <summary>
        /// Profile of the horizontal lower mounting construction.
        /// </summary>
        private Torvolio.CyMath.Geo2D.Profile2 profileHLower;
        /// <summary>
        /// Profile of the vertical mounting construction.
        /// </summary>
        private Torvolio.CyMath.Geo2D.Profile2 profileV;
        /// <summary>
        /// Height of the horizontal mounting profile.
        /// </summary>
        private double pHeightH = 0.0;
        /// <summary>
        /// Height of horizontal mounting profile of the lower region.
        /// </summary>
        private double pHeightHLower = 0.0;
        /// <summary>
        /// Height of the vertical mounting profile.
        /// </summary>
        private double pHeightV = 0.0;
        /// <summary>
        /// Rotation angle of the roof hook.
        /// </summary>
        private double rotAngle;
        /// <summary>
        /// Width of the horizontal mounting profile.
        /// </summary>
        private double pWidthH = 0.0;
        /// <summary>
        /// Width of horizontal mounting profile of the lower region.
        /// </summary>
        private double pWidthHLower = 0.0;
        /// <summary>
        /// Width of the vertical mounting profile.
        /// </summary>
        private double pWidthV = 0.0;
        /// <summary>
        /// The maximal horizontal extension of the solar module.
        /// </summary>
        private double extMaxH;
        /// <summary>
        /// The maximal vertical extension of the solar module.
        /// </summary>
        private double extMaxV;
        /// <summary>
        /// Height of the roof anchor above roof level.
        /// </summary>
        private double hRoofAnchor;
        /// <summary>
        /// Mounting constructions flags.
        /// </summary>
        private SolarMountingFlags flags;
        /// <summary>
        /// Custom mounting flags.
        /// </summary>
        private int mountingFlags = 0x0;
        /// <summary>
        /// Custom mounting parameters.
        /// </summary>
        private double[] customParams = null;
        /// <summary>
        /// Vertical distance between the mounting lines.
        /// </summary>
        private double extEndClampace;
        /// <summary>
        /// Horizontal distance between the mounting lines.
        /// </summary>
        private double extHori;
                      
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="empty">True, to create an empty instance.</param>
        public RoofMountingData(bool empty) : 
            base(empty ? string.Empty : "DefaultMountingSample")
        {
            // The empty instance has an empty identifier, so HasMountingConstruction is false for
            // it. Only its display name is set and every other field keeps its default, including
            // null offsets and files.
            if (empty) {
                this.name = ResourceHelper.GetString("strNoMountingName");
                return;
            }
            this.name = ResourceHelper.GetString("strDefaultMountingName");
            // The leading "*\" marks these default part files as relative to the registered search
            // folders rather than as absolute paths.
            this.fileH = @"*\" + ResourceHelper.GetString("filDefaultProfileH");
            this.fileV = @"*\" + ResourceHelper.GetString("filDefaultProfileV");
            this.fileEndClamp = @"*\" + ResourceHelper.GetString("filDefaultEndClamp");
            this.fileMidClamp = @"*\" + ResourceHelper.GetString("filDefaultMidClamp");
            this.fileRailClamp = @"*\" + ResourceHelper.GetString("filDefaultRailClamp");
            this.fileShim = @"*\" + ResourceHelper.GetString("filDefaultShim");
            this.fileRoofHook = @"*\" + ResourceHelper.GetString("filDefaultRoofHook");
            this.ecOffset = new Vector3(-0.005, 0, 0);
            this.mcOffset = new Vector3(0, 0, 0);
            this.rcOffset = new Vector3(0, 0, 0);
            this.roOffset = new Vector3(0, 0, 0);
            this.offsetH = new Vector3(0, 0, 0);
            this.offsetV = new Vector3(0, 0, 0);
            this.shimOffset = new Vector3(0, 0, 0);
            this.hRoofAnchor = def_AnchorHeight;
            this.drH = def_DistanceRatioHori;
            this.drV = def_DistanceRatioVert;
            this.extMinH = def_MinExtensionHori;
            this.extMinV = def_MinExtensionVert;
            // The working extensions start at their minimum, so the initial spacing is the
            // smallest allowed one.
            this.extHori = this.extMinH;
            this.extEndClampace = this.extMinV;
            this.anchorDistH = def_MaxExtensionHori;
            this.anchorDistV = def_MaxExtensionVert;
            this.extHook = def_MaxAnchorExtension;
            this.extMaxH = def_MaxPanelExtensionHori;
            this.extMaxV = def_MaxPanelExtensionVert;
            this.flags = defMountingFlags;
            this.mountingFlags = 0;
            this.customParams = null;
            this.rotAngle = Util.PI_HALF;
            // WithProfiles is added on top of the default flags, so a new default instance builds
            // profiles. Instances read from config take their flags as given.
            int _flags = (int)this.flags;
            FlagSet.SetFlag(ref _flags, (int)SolarMountingFlags.WithProfiles);
            this.flags = (SolarMountingFlags)_flags;
        }      

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="identifier">The identifier that is used to create the setting.</param>
        public RoofMountingData(string identifier) : base(identifier)
        {
        }
		
        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source"></param>
        /// <exception cref="ArgumentNullException"></exception>
        public RoofMountingData(RoofMountingData source) : base(source)
        {
            // The source's private copy is used directly, so values are copied even when
            // identifiers differ. CopyValuesTo would skip the copy in that case.
            source.copyValues(this);
        }

        /// <summary>
        /// Creates the instance and initializes its values from the given serialization info.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected RoofMountingData(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            try {          
                serializationVersion = info.GetByte("version");
                name = info.GetString("name");
                comment = info.GetString("comment");
                fileH = info.GetString("profileFileH");
                fileV = info.GetString("profileFileV");
                fileEndClamp = info.GetString("endClampFile");
                fileMidClamp = info.GetString("midClampFile");
                fileRailClamp = info.GetString("railClampFile");
                fileRoofHook = info.GetString("roofHookFile");
                ecOffset = (Vector3)info.GetValue("endClampOffset", typeof(Vector3));
                mcOffset = (Vector3)info.GetValue("midClampOffset", typeof(Vector3));
                rcOffset = (Vector3)info.GetValue("railClampOffset", typeof(Vector3));
                roOffset = (Vector3)info.GetValue("roofHookOffset", typeof(Vector3));
                drV = info.GetDouble("distanceRatioVert");
                extMinH = info.GetDouble("minExtensionHori");
                extMinV = info.GetDouble("minExtensionVert");
                extHori = info.GetDouble("extensionHori");
                extEndClampace = info.GetDouble("extensionVert");
                anchorDistH = info.GetDouble("maxAnchorDistanceHori");
                anchorDistV = info.GetDouble("maxAnchorDistanceVert");
                extHook = info.GetDouble("maxAnchorExtension");
                // Each version block reads only the keys that exist from that format version on.
                // Fields that are newer than the loaded data keep their field initialisers or the
                // type's default, for example drH stays 0 for data older than version 4.
                if (serializationVersion >= 2) {
                    profileDataH = (RoofMountingProfile)info.GetValue("profileDataH", typeof(RoofMountingProfile));                                    
                    profileDataV = (RoofMountingProfile)info.GetValue("profileDataV", typeof(RoofMountingProfile));                    
                }
                if (serializationVersion >= 3) {
                    this.extMaxH = info.GetDouble("maxExtensionHori");
                    this.extMaxV = info.GetDouble("maxExtensionVert");
                    this.hRoofAnchor = info.GetDouble("anchorHeight");
                    this.flags = (SolarMountingFlags)info.GetInt32("mountingFlags");
                    this.mountingFlags = info.GetInt32("customFlags");
                    this.customParams = (double[])info.GetValue("customParams", typeof(double[]));
                }
                if (serializationVersion >= 4) {
                    this.drH = info.GetDouble("distanceRatioHori");
                }
                if (serializationVersion >= 5) {
                    this.offsetH = (Vector3)info.GetValue("profileOffsetH", typeof(Vector3));
                    this.offsetV = (Vector3)info.GetValue("profileOffsetV", typeof(Vector3));
                }
                if (serializationVersion >= 6) {
                    this.fileShim = info.GetString("shimFile");
                    this.shimOffset = (Vector3)info.GetValue("shimOffset", typeof(Vector3));
                }
                if (serializationVersion >= 7) {
                    this.rotAngle = info.GetDouble("roofHookRotation");
                }
                if (serializationVersion >= 8) {
                    this.fileHLower = info.GetString("profileFileHLower");;
                    this.profileDataHLower = (RoofMountingProfile)info.GetValue("profileDataHLower", typeof(RoofMountingProfile));;;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                drH = def_DistanceRatioHori;
                drV = def_DistanceRatioVert;
                extMinV = def_MinExtensionVert;
                extMinH = def_MinExtensionHori;
                extEndClampace = extMinV;
                extHori = extMinH;
                anchorDistV = def_MaxExtensionVert;
                anchorDistH = def_MaxExtensionHori;
                extHook = def_MaxAnchorExtension;
                hRoofAnchor = def_AnchorHeight;
                this.flags = defMountingFlags;
            }
        }

        /// <summary>
        /// Clones this instance. Implements the ICloneable interface.
        /// </summary>
        /// <returns>Copy of this instance.</returns>
        public override object Clone()
        {
            return new RoofMountingData(this);
        }

        /// <summary>
        /// Stores the object data of this instance to the given serialization info.
        /// Implements the ISerializable interface.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // The current version is always written together with every key, so data saved here
            // can always be read by the version-gated constructor.
            info.AddValue("version", currentSerializationVersion);
            info.AddValue("name", name);
            info.AddValue("comment", comment);
            info.AddValue("profileFileH", fileH);
            info.AddValue("profileFileV", fileV);
            info.AddValue("endClampFile", fileEndClamp);
            info.AddValue("midClampFile", fileMidClamp);
            info.AddValue("railClampFile", fileRailClamp);
            info.AddValue("roofHookFile", fileRoofHook);
            info.AddValue("endClampOffset", ecOffset);
            info.AddValue("midClampOffset", mcOffset);
            info.AddValue("railClampOffset", rcOffset);
            info.AddValue("roofHookOffset", roOffset);
            info.AddValue("distanceRatioVert", drV);
            info.AddValue("minExtensionHori", extMinH);
            info.AddValue("minExtensionVert", extMinV);
            info.AddValue("extensionHori", extHori);
            info.AddValue("extensionVert", extEndClampace);
            info.AddValue("maxAnchorDistanceHori", anchorDistH);
            info.AddValue("maxAnchorDistanceVert", anchorDistV);
            info.AddValue("maxAnchorExtension", extHook);
            info.AddValue("profileDataH", profileDataH);
            info.AddValue("profileDataV", profileDataV);
            info.AddValue("maxExtensionHori", extMaxH);
            info.AddValue("maxExtensionVert", extMaxV);
            info.AddValue("anchorHeight", hRoofAnchor);
            info.AddValue("mountingFlags", (int)flags);
            info.AddValue("customFlags", mountingFlags);
            info.AddValue("customParams", customParams);
            info.AddValue("distanceRatioHori", drH);
            info.AddValue("profileOffsetH", offsetH);
            info.AddValue("profileOffsetV", offsetV);
            info.AddValue("shimFile", fileShim);
            info.AddValue("shimOffset", shimOffset);
            info.AddValue("roofHookRotation", rotAngle);
            info.AddValue("profileFileHLower", fileHLower);
            info.AddValue("profileDataHLower", profileDataHLower);
        }
        
        /// <summary>
        /// Copies all values of this instance to the given destination instance.
        /// </summary>
        /// <param name="destination">Instance that will be changed.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public virtual void CopyValuesTo(RoofMountingData destination)
        {
            if (destination == null) {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this) {
                return;
            }
            // Values are only copied between instances with the same identifier. For a mismatch
            // the call silently returns without changing the destination.
            if (!destination.Identifier.Equals(this.Identifier)) {
                return;
            }
            this.copyValues(destination);
        }

        /// <summary>
        /// Copies all values from the given source to this instance.
        /// </summary>
        /// <param name="source">Instance the values will be taken from.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public virtual void CopyValuesFrom(RoofMountingData source)
        {
            if (source == null) {
                throw new BaseArgumentNullException("source");
            }
            if (source == this) {
                return;
            }
            // Copying goes through CopyValuesTo, so the same identifier rule applies in this
            // direction too.
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Returns true, if these settings define a valid mounting construction.
        /// </summary>
        public bool HasMountingConstruction
        {
            get { return !string.IsNullOrEmpty(this.Identifier); }
        }

        /// <summary>
        /// Provides the overall depth of the mounting construction.
        /// </summary>
        public double MountingConstructionDepth
        {
            get {
                // Without an identifier there is no construction, so the depth is zero even if
                // profiles are loaded.
                if (!this.HasMountingConstruction) {
                    return 0.0;
                }
                // The depth is the sum of the loaded horizontal and vertical profile heights. The
                // lower horizontal profile is not counted. Example: heights 0.04 and 0.03 give a
                // depth of 0.07.
                double _depth = 0.0;
                if (this.profileH != null) {
                    _depth += this.pHeightH;
                }                
                if (this.profileV != null) {
                    _depth += this.pHeightV;
                }
                return _depth;
            }
        }

        /// <summary>
        /// Gets or sets the comment text of this setting.
        /// </summary>
        public string Comment
        {
            get { return this.comment; }
            set { this.comment = value; }
        }

        /// <summary>
        /// Gets or sets the file name (full path) of the horizontal mounting profile.
        /// </summary>
        public string ProfileFileH
        {
            get 
            { 
                if (string.IsNullOrEmpty(this.fileH)) {
                    return string.Empty;
                }
                // The field stores a relative name, and it is resolved to a full path on every
                // read.
                return ProfileLoader.GetAbsoluteProfilePath(this.fileH);
            }
            set 
            {
                if (string.IsNullOrEmpty(value)) {
                    this.fileH = value;
                    return;
                }
                string _relative = ProfileLoader.GetRelativeProfilePath(value);
                if (!string.IsNullOrEmpty(_relative)) {
                    this.fileH = _relative;
                }
            }
        }

        /// <summary>
        /// Gets or sets the file name (full path) of the lower horizontal mounting profile.
        /// </summary>
        public string ProfileFileHLower
        {
            get 
            { 
                if (string.IsNullOrEmpty(this.fileHLower)) {
                    return string.Empty;
                }
                return ProfileLoader.GetAbsoluteProfilePath(this.fileHLower);
            }
            set 
            {
                if (string.IsNullOrEmpty(value)) {
                    this.fileHLower = value;
                    return;
                }
                string _relative = ProfileLoader.GetRelativeProfilePath(value);
                if (!string.IsNullOrEmpty(_relative)) {
                    this.fileHLower = _relative;
                }
            }
        }

        /// <summary>
        /// Gets or sets the file name (full path) of the vertical mounting profile.
        /// </summary>
        public string ProfileFileV
        {
            get 
            { 
                if (string.IsNullOrEmpty(this.fileV)) {
                    return string.Empty;
                }
                return ProfileLoader.GetAbsoluteProfilePath(this.fileV);
            }
            set 
            {
                if (string.IsNullOrEmpty(value)) {
                    this.fileV = value;
                    return;
                }
                string _relative = ProfileLoader.GetRelativeProfilePath(value);
                if (!string.IsNullOrEmpty(_relative)) {
                    this.fileV = _relative; 
                }
            }
        }

        /// <summary>
        /// Gets the mounting profile data of the horizontal profile.
        /// </summary>
        public RoofMountingProfile ProfileDataH
        {
            get { return this.profileDataH; }
        }

        /// <summary>
        /// Gets the mounting profile data of the lower horizontal profile.
        /// </summary>
        public RoofMountingProfile ProfileDataHLower
        {
            get { return this.profileDataHLower; }
        }

        /// <summary>
        /// Gets the mounting profile data of the vertical profile.
        /// </summary>
        public RoofMountingProfile ProfileDataV
        {
            get { return this.profileDataV; }
        }

        /// <summary>
        /// Returns the profile of the lower horizontal mounting construction of the solar panel.
        /// </summary>
        public Profile2 ProfileHLower
        {
            get { return this.profileHLower; }
        }

        /// <summary>
        /// Returns the profile of the horizontal mounting construction of the solar panel.
        /// </summary>
        public Profile2 ProfileH
        {
            get { return this.profileH; }
        }

        /// <summary>
        /// Returns the profile of the vertical mounting construction of the solar panel.
        /// </summary>
        public Profile2 ProfileV
        {
            get { return this.profileV; }
        }

        /// <summary>
        /// The height of the horizontal mounting profile.
        /// </summary>
        public double ProfileHeightH
        {
            get { return this.pHeightH; }
        }

        /// <summary>
        /// The height of the horizontal lower mounting profile.
        /// </summary>
        public double ProfileHeightHLower
        {
            get { return this.pHeightHLower; }
        }

        /// <summary>
        /// The height of the vertical mounting profile.
        /// </summary>
        public double ProfileHeightV
        {
            get { return this.pHeightV; }
        }

        /// <summary>
        /// The with (y-axis) of the horizontal mounting profile.
        /// </summary>
        public double ProfileWidthH
        {
            get { return this.pWidthH; }
        }

        /// <summary>
        /// The with (y-axis) of the horizontal lower mounting profile.
        /// </summary>
        public double ProfileWidthHLower
        {
            get { return this.pWidthHLower; }
        }

        /// <summary>
        /// The with (y-axis) of the vertical mounting profile.
        /// </summary>
        public double ProfileWidthV
        {
            get { return this.pWidthV; }
        }

        /// <summary>
        /// Gets or sets the file name (full path) of the end clamp.
        /// </summary>
        public string EndClampFile
        {
            get { return ToAbsoluteProfilePath(this.fileEndClamp); }
            set
            {
                if (PathListItem.IsRelativePath(value)) {
                    this.fileEndClamp = value;
                } else {
                    string _relative = ToRelativeProfilePath(value);
                    if (!string.IsNullOrEmpty(_relative)) {
                        this.fileEndClamp = _relative;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the file name (full path) of the mid clamp.
        /// </summary>
        public string MidClampFile
        {
            get { return ToAbsoluteProfilePath(this.fileMidClamp); }
            set
            {
                if (PathListItem.IsRelativePath(value)) {
                    this.fileMidClamp = value;
                } else {
                    string _relative = ToRelativeProfilePath(value);
                    if (!string.IsNullOrEmpty(_relative)) {
                        this.fileMidClamp = _relative;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the file name (full path) of the rail clamp.
        /// </summary>
        public string RailClampFile
        {
            get { return ToAbsoluteProfilePath(this.fileRailClamp); }
            set
            {
                if (PathListItem.IsRelativePath(value)) {
                    this.fileRailClamp = value;
                } else {
                    string _relative = ToRelativeProfilePath(value);
                    if (!string.IsNullOrEmpty(_relative)) {
                        this.fileRailClamp = _relative;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the file name (full path) of the roof hook.
        /// </summary>
        public string RoofHookFile
        {
            get { return ToAbsoluteProfilePath(this.fileRoofHook); }
            set
            {
                if (PathListItem.IsRelativePath(value)) {
                    this.fileRoofHook = value;
                } else {
                    string _relative = ToRelativeProfilePath(value);
                    if (!string.IsNullOrEmpty(_relative)) {
                        this.fileRoofHook = _relative;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the file name (full path) of the shim.
        /// </summary>
        public string ShimFile
        {
            get { return ToAbsoluteProfilePath(this.fileShim); }
            set
            {
                if (PathListItem.IsRelativePath(value)) {
                    this.fileShim = value;
                } else {
                    string _relative = ToRelativeProfilePath(value);
                    if (!string.IsNullOrEmpty(_relative)) {
                        this.fileShim = _relative;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the offset that will be applied to the end clamps.
        /// </summary>
        public Vector3 EndClampOffset
        {
            get { return this.ecOffset; }
            // An existing vector is updated in place, so any other holder of the same reference
            // sees the change. When the field was null, a new vector is created instead.
            set {
                if (value != null) {
                    if (this.ecOffset == null) {
                        this.ecOffset = new Vector3(value);
                    } else {
                        this.ecOffset.CopyValuesFrom(value);
                    }
                } else {
                    this.ecOffset = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the offset that will be applied to the middle clamps.
        /// </summary>
        public Vector3 MidClampOffset
        {
            get { return this.mcOffset; }
            set {
                if (value != null) {
                    if (this.mcOffset == null) {
                        this.mcOffset = new Vector3(value);
                    } else {
                        this.mcOffset.CopyValuesFrom(value);
                    }
                } else {
                    this.mcOffset = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the offset that will be applied to the rail clamps.
        /// </summary>
        public Vector3 RailClampOffset
        {
            get { return this.rcOffset; }
            set {
                if (value != null) {
                    if (this.rcOffset == null) {
                        this.rcOffset = new Vector3(value);
                    } else {
                        this.rcOffset.CopyValuesFrom(value);
                    }
                } else {
                    this.rcOffset = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the offset that will be applied to the roof hooks.
        /// </summary>
        public Vector3 RoofHookOffset
        {
            get { return this.roOffset; }
            set {
                if (value != null) {
                    if (this.roOffset == null) {
                        this.roOffset = new Vector3(value);
                    } else {
                        this.roOffset.CopyValuesFrom(value);
                    }
                } else {
                    this.roOffset = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the offset that will be applied to the horizontal profile.
        /// </summary>
        public Vector3 ProfileOffsetH
        {
            get { return this.offsetH; }
            set {
                if (value != null) {
                    if (this.offsetH == null) {
                        this.offsetH = new Vector3(value);
                    } else {
                        this.offsetH.CopyValuesFrom(value);
                    }
                } else {
                    this.offsetH = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the offset that will be applied to the vertical profile. To make this offset have effect, the
        /// vertical profile must be enabled for placement.
        /// </summary>
        public Vector3 ProfileOffsetV
        {
            get { return this.offsetV; }
            set {
                if (value != null) {
                    if (this.offsetV == null) {
                        this.offsetV = new Vector3(value);
                    } else {
                        this.offsetV.CopyValuesFrom(value);
                    }
                } else {
                    this.offsetV = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the offset that will be applied to the shim pieces.
        /// </summary>
        public Vector3 ShimOffset
        {
            get { return this.shimOffset; }
            set {
                if (value != null) {
                    if (this.shimOffset == null) {
                        this.shimOffset = new Vector3(value);
                    } else {
                        this.shimOffset.CopyValuesFrom(value);
                    }
                } else {
                    this.shimOffset = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the ratio with witch the height of the left and right mounting lines will be calculated. Can be used to e.g.
        /// to compensate the roof slope or orientation.If the value is set to 0.0 the left mound line (near roof level) will determine the
        /// final distance of the horizontal profile and if the value is set to 1.0 the right mound line (far from roof level) will determine the
        /// final distance of the horizontal profile.
        /// </summary>
        public double DistanceRatioHori
        {
            get { return this.drH; }
            set { this.drH = value; ;}
        }

        /// <summary>
        /// Gets or sets the ratio with witch the vertical distance of the upper and lower mounting lines will be calculated respectively how
        /// deep the upper module will be mounted. If the value is set to 0.0 the lower mound line (near roof)
        /// will determine the final distance of the vertical mounting profile and if the value is set to 1.0 the upper mound line (far from roof)
        /// will determine the final distance of the vertical profile.
        /// </summary>
        public double DistanceRatioVert
        {
            get { return this.drV; }
            set { this.drV = value; }
        }

        /// <summary>
        /// Gets or sets the minimal horizontal distance between upper and lower mounting lines (mounting axes). The distance will
        /// always be greater than or equal to this value. 
        /// </summary>
        public double MinExtensionHori
        {
            get { return this.extMinH; }
            set { this.extMinH = value; }
        }

        /// <summary>
        /// Gets or sets the minimal vertical distance between upper and lower mounting lines (mounting axes). The distance will
        /// always be greater than or equal to this value. Depending on the current settings of the module this will be
        /// the minimal distance between upper and lower end clamps.
        /// </summary>
        public double MinExtensionVert
        {
            get { return this.extMinV; }
            set { this.extMinV = value; }
        }

        /// <summary>
        /// Gets or sets the horizontal distance (extension) between the mounting lines (end clamps). This value is only applied
        /// if it is larger than or equal to the distance defined by the end clamp file.
        /// </summary>
        public double ExtensionHori
        {
            get { return this.extHori; }
            set { this.extHori = value; }
        }

        /// <summary>
        /// Gets or sets the vertical distance (extension) between the mounting lines (end clamps). This value is only applied
        /// if it is larger than or equal to the distance defined by the end clamp file.
        /// </summary>
        public double ExtensionVert
        {
            get { return this.extEndClampace; }
            set { this.extEndClampace = value; }
        }

        /// <summary>
        /// Gets or sets the maximal horizontal distance between two profiles (anchors) of the mounting system.
        /// </summary>
        public double MaxAnchorDistanceHori
        {
            get { return this.anchorDistH; }
            set { this.anchorDistH = value;; }
        }

        /// <summary>
        /// Gets or sets the maximal vertical distance between two profiles (anchors) of the mounting system.
        /// </summary>
        public double MaxAnchorDistanceVert
        {
            get { return this.anchorDistV; }
            set { this.anchorDistV = value; }
        }

        /// <summary>
        /// Gets or sets the maximal horizontal distance between the outer anchors and the module side by extention the mounting lines.
        /// </summary>
        public double MaxAnchorExtension
        {
            get { return this.extHook; }
            set { this.extHook = value; }
        }

        /// <summary>
        /// Gets or sets the maximal extension of the solar module along the mounting profile.
        /// </summary>
        public double MaxExtensionHori
        {
            get { return this.extMaxH; }
            set { this.extMaxH = value; }
        }

        /// <summary>
        /// Gets or sets the maximal extension of the solar module along the vertical mounting profile.
        /// </summary>
        public double MaxExtensionVert
        {
            get { return this.extMaxV; }
            set { this.extMaxV = value; }
        }

        /// <summary>
        /// Gets or sets the height of the roof anchor above roof level respectively the thickness of the roof covering.
        /// </summary>
        public double AnchorHeight
        {
            get { return this.hRoofAnchor; }
            set { this.hRoofAnchor = value; }
        }

        /// <summary>
        /// Gets or sets, whether the mounting profile will be placed below or above the third mounting axis. The mounting profile is the
        /// last element of the mounting construction and lies at the roof mounting lines.
        /// </summary>
        public bool IsProfileHorizontalBottom
        {
            get { return !this.IsProfileHorizontalTop; }
            set { this.IsProfileHorizontalTop = !value; }
        }

        /// <summary>
        /// Gets or sets, whether the mounting profile will be placed above or below the third mounting axis. The mounting profile is the
        /// last element of the mounting construction and lies at the roof mounting lines.
        /// </summary>
        public bool IsProfileHorizontalTop
        {
            get { return FlagSet.AllFlagsSet(this.flags, SolarMountingFlags.ProfileHorizontalTop); }
            set {
                int _flags = (int)this.flags;
                if (value) {
                    FlagSet.SetFlag(ref _flags, (int)SolarMountingFlags.ProfileHorizontalTop);
                } else {
                    FlagSet.RemoveFlag(ref _flags, (int)SolarMountingFlags.ProfileHorizontalTop);
                }
                this.flags = (SolarMountingFlags)_flags;
            }            
        }

        /// <summary>
        /// Gets or sets, whether the vertical mounting profile of a solar module mounting will be placed below or above the second mounting axis. The second mounting axis lies
        /// at the positions where solar module will be clamped to the mounting profiles.
        /// </summary>
        public bool IsProfileVerticalBottom
        {
            get { return !this.IsProfileVerticalTop; }
            set { this.IsProfileVerticalTop = !value; }
        }

        /// <summary>
        /// Gets or sets, whether the vertical mounting profile of a solar module mounting will be placed above or below the second mounting axis. The second mounting axis lies
        /// at the positions where solar module will be clamped to the mounting profiles.
        /// </summary>
        public bool IsProfileVerticalTop
        {
            get { return FlagSet.AllFlagsSet(this.flags, SolarMountingFlags.ProfileVerticalTop); }
            set {
                int _flags = (int)this.flags;
                if (value) {
                    FlagSet.SetFlag(ref _flags, (int)SolarMountingFlags.ProfileVerticalTop);
                } else {
                    FlagSet.RemoveFlag(ref _flags, (int)SolarMountingFlags.ProfileVerticalTop);
                }
                this.flags = (SolarMountingFlags)_flags;
            }            
        }

        /// <summary>
        /// Gets or sets, whether the horizontal profiles will be horizontally aligned towards the top or towards the bottom.
        /// </summary>
        public bool IsProfileTopAligned
        {
            get { return FlagSet.AllFlagsSet(this.flags, SolarMountingFlags.ProfileTopAligned); }
            set {
                int _flags = (int)this.flags;
                if (value) {
                    FlagSet.SetFlag(ref _flags, (int)SolarMountingFlags.ProfileTopAligned);
                } else {
                    FlagSet.RemoveFlag(ref _flags, (int)SolarMountingFlags.ProfileTopAligned);
                }
                this.flags = (SolarMountingFlags)_flags;
            }            
        }

        /// <summary>
        /// Gets or sets whether the solar module will be mounted on the vertical mounting axes. If this is not set
        /// the solar module will be mounted on the horizontal mounting axes.
        /// </summary>
        public bool IsMountedVertical
        {
            get { return FlagSet.AllFlagsSet(this.flags, SolarMountingFlags.MountedOnVerticalAxes); }
            set {
                int _flags = (int)this.flags;
                if (value) {
                    FlagSet.SetFlag(ref _flags, (int)SolarMountingFlags.MountedOnVerticalAxes);
                } else {
                    FlagSet.RemoveFlag(ref _flags, (int)SolarMountingFlags.MountedOnVerticalAxes);
                }
                this.flags = (SolarMountingFlags)_flags;
            }            
        }

        /// <summary>
        /// Gets or sets whether the solar module will be mounted on the horizontal mounting axes. If this is not set
        /// the solar module will be mounted on the vertical mounting axes.
        /// </summary>
        public bool IsMountedHorizontal
        {
            get { return FlagSet.AllFlagsSet(this.flags, SolarMountingFlags.MountedOnHorizontalAxes); }
            set {
                int _flags = (int)this.flags;
                if (value) {
                    FlagSet.SetFlag(ref _flags, (int)SolarMountingFlags.MountedOnHorizontalAxes);
                } else {
                    FlagSet.RemoveFlag(ref _flags, (int)SolarMountingFlags.MountedOnHorizontalAxes);
                }
                this.flags = (SolarMountingFlags)_flags;
            }            
        }

        /// <summary>
        /// Gets or sets, whether the mounting construction comes with profiles or whether it is only
        /// a disconnected cross.
        /// </summary>
        public bool WithProfiles
        {
            get { return FlagSet.AllFlagsSet(this.flags, SolarMountingFlags.WithProfiles); }
            set {
                int _flags = (int)this.flags;
                if (value) {
                    FlagSet.SetFlag(ref _flags, (int)SolarMountingFlags.WithProfiles);
                } else {
                    FlagSet.RemoveFlag(ref _flags, (int)SolarMountingFlags.WithProfiles);
                }
                this.flags = (SolarMountingFlags)_flags;
            }            
        }

        /// <summary>
        /// Gets or sets whether the placement is a custom placement.
        /// </summary>
        public bool IsMountedCustom
        {
            get { return FlagSet.AllFlagsSet(this.flags, SolarMountingFlags.MountedCustom); }
            set {
                int _flags = (int)this.flags;
                if (value) {
                    FlagSet.SetFlag(ref _flags, (int)SolarMountingFlags.MountedCustom);
                } else {
                    FlagSet.RemoveFlag(ref _flags, (int)SolarMountingFlags.MountedCustom);
                }
                this.flags = (SolarMountingFlags)_flags;
            }            
        }

        /// <summary>
        /// Gets or sets the custom control flags of this instance.
        /// </summary>
        public int CustomFlags
        {
            get { return this.mountingFlags; }
            set { this.mountingFlags = value; }
        }

        /// <summary>
        /// Gets or sets the custom parameters of this instance.
        /// </summary>
        public double[] CustomParams
        {
            get { return this.customParams; }
            set { this.customParams = value; }
        }

		/// <summary>
        /// Gets or sets the roofHook rotation angle. 0deg is along the mounting profile.
        /// </summary>
        public double RoofHookRotation
        {
            get { return this.rotAngle; }
            set { this.rotAngle = value; }
        }
        #region Configuration
        /// <summary>
        /// Reads the mounting settings from the given configuration category.
        /// </summary>
        /// <param name="configCategory">Category the values will be taken from.</param>
        /// <returns>True, if the values could be read.</returns>
        public virtual bool ReadFromConfig(CyConfigCategory configCategory)
        {
            if (configCategory == null) {
                return false;
            }
            try {
                // Reading from config always resets the working extensions to the minimums that
                // were just read, and it does not touch the shim file, the lower profile file or
                // the hook rotation.
                this.name = configCategory.GetValue<string>("Name", string.Empty);
                this.comment = configCategory.GetValue<string>("Comment", string.Empty);
                this.anchorDistH = configCategory.GetValue<double>("MaxAnchorDistanceHori", def_MaxExtensionHori);
                this.anchorDistV = configCategory.GetValue<double>("MaxAnchorDistanceVert", def_MaxExtensionVert);
                this.fileH = configCategory.GetValue<string>("ProfileFileH", string.Empty);
                this.fileV = configCategory.GetValue<string>("ProfileFileV", string.Empty);
                this.offsetH = configCategory.GetValue<Vector3>("ProfileOffsetH", Vector3.zeroVector);
                this.offsetV = configCategory.GetValue<Vector3>("ProfileOffsetV", Vector3.zeroVector);
                this.fileEndClamp = configCategory.GetValue<string>("EndClampFile", string.Empty);
                this.fileMidClamp = configCategory.GetValue<string>("MidClampFile", string.Empty);
                this.fileRailClamp = configCategory.GetValue<string>("RailClampFile", string.Empty);
                this.fileRoofHook = configCategory.GetValue<string>("RoofHookFile", string.Empty);
                this.ecOffset = configCategory.GetValue<Vector3>("EndClampOffset", Vector3.zeroVector);
                this.mcOffset = configCategory.GetValue<Vector3>("MidClampOffset", Vector3.zeroVector);
                this.rcOffset = configCategory.GetValue<Vector3>("RailClampOffset", Vector3.zeroVector);
                this.roOffset = configCategory.GetValue<Vector3>("RoofHookOffset", Vector3.zeroVector);
                this.shimOffset = configCategory.GetValue<Vector3>("ShimOffset", Vector3.zeroVector);
                this.drH = configCategory.GetValue<double>("DistanceRatioHori", def_DistanceRatioHori);
                this.drV = configCategory.GetValue<double>("DistanceRatioVert", def_DistanceRatioVert);
                this.extMinH = configCategory.GetValue<double>("MinExtensionHori", def_MinExtensionHori);
                this.extMinV = configCategory.GetValue<double>("MinExtensionVert", def_MinExtensionVert);
                this.extHori = this.extMinH;
                this.extEndClampace = this.extMinV;
                // These keys were already read above with the same defaults, so this second read
                // gives the same result.
                this.anchorDistH = configCategory.GetValue<double>("MaxAnchorDistanceHori", def_MaxExtensionHori);
                this.anchorDistV = configCategory.GetValue<double>("MaxAnchorDistanceVert", def_MaxExtensionVert);
                this.extHook = configCategory.GetValue<double>("MaxAnchorExtension", def_MaxAnchorExtension);
                this.extMaxH = configCategory.GetValue<double>("MaxExtensionHori", def_MaxPanelExtensionHori);
                this.extMaxV = configCategory.GetValue<double>("MaxExtensionVert", def_MaxPanelExtensionVert);
                this.hRoofAnchor = configCategory.GetValue<double>("AnchorHeight", def_AnchorHeight);
                this.flags = (SolarMountingFlags)configCategory.GetValue<int>("MountingFlags", (int)defMountingFlags);
                // The custom flags default to the parameter count constant, which is zero.
                this.mountingFlags = configCategory.GetValue<int>("CustomFlags", def_paramCount);
                return true;
            } catch (Exception ex) {
                Logging.Log(this, ex);
            }
            return false;
        }
        #endregion
  
        /// <summary>
        /// Updates the profile and loader information.
        /// </summary>
        public void UpdateSystem()
        {
            IORegister _reg = null;
            IFileTypeCategory _cat = IOManager.IOCategories[AECCategoryType.Profiles];
            if (_cat != null) {
                _reg = _cat.IORegister;
            }
            if (_reg == null) {
                return;
            }
            // The loader is looked up by a dummy file name because only the extension is used to
            // pick it. If no profile loader is registered, nothing is updated and the old profiles
            // remain.
            ProfileLoader _loader = _reg.FindLoaderByExtension("test.profile") as ProfileLoader;
            if (_loader == null) {
                return;
            }
            string _hfile = this.ProfileFileH;
            // A missing or nonexistent file clears the profile, so the matching height and width
            // end at zero further below.
            if (string.IsNullOrEmpty(_hfile) || !File.Exists(_hfile)) {
                this.profileH = null;
            } else {
                this.profileH = _loader.Load(_hfile) as Profile2;
            }
            _hfile = this.ProfileFileHLower;
            if (string.IsNullOrEmpty(_hfile) || !File.Exists(_hfile)) {
                this.profileHLower = null;
            } else {
                this.profileHLower = _loader.Load(_hfile) as Profile2;
            }
            string _vfile = this.ProfileFileV;
            if (string.IsNullOrEmpty(_vfile) || !File.Exists(_vfile)) {
                this.profileV = null;
            } else {
                this.profileV = _loader.Load(_vfile) as Profile2;
            }
            // Sizes are reset before they are measured, so a profile that is now missing cannot
            // keep an old height or width.
            this.pHeightH = 0.0;
            this.pHeightHLower = 0.0;
            this.pHeightV = 0.0;
            this.pWidthH = 0.0;
            this.pWidthHLower = 0.0;
            this.pWidthV = 0.0;
            
            if (this.profileH != null) {
                BBox2 _box = this.profileH.GetBBox();
                // Height and width come from the 2D bounding box of the profile outline, so hollow
                // or irregular sections report their outer extents.
                this.pHeightH = _box.Height;
                this.pWidthH = _box.Width;
            }
            if (this.profileHLower != null) {
                BBox2 _box = this.profileHLower.GetBBox();
                this.pHeightHLower = _box.Height;
                this.pWidthHLower = _box.Width;
            }
            if (this.profileV != null) {
                BBox2 _box = this.profileV.GetBBox();
                this.pHeightV = _box.Height;
                this.pWidthV = _box.Width;
            }
            // Profile data is rebuilt only when its identifier no longer matches the stored
            // relative file name. The comparison ignores case, so a change in case alone keeps the
            // cached data.
            if (this.profileDataH == null || string.Compare(this.profileDataH.Identifier, this.fileH, StringComparison.OrdinalIgnoreCase) != 0) { 
                this.profileDataH = RoofMountingProfile.CreateMountingProfileData(this.fileH);
            }
            if (this.profileDataHLower == null || string.Compare(this.profileDataHLower.Identifier, this.fileHLower, StringComparison.OrdinalIgnoreCase) != 0) { 
                this.profileDataHLower = RoofMountingProfile.CreateMountingProfileData(this.fileHLower);
            }
            if (this.profileDataV == null || string.Compare(this.profileDataV.Identifier, this.fileV, StringComparison.OrdinalIgnoreCase) != 0) {
                this.profileDataV = RoofMountingProfile.CreateMountingProfileData(this.fileV);
            }
        }

        /// <summary>
        /// Creates a solid that represents a mounting profile of this solar panel mounting along the given axis. Depending on the placement settings the
        /// resulting solid might be clipped. In this case the length of the returned solid, might differ from the given axis length.
        /// </summary>
        /// <param name="axis">Axis along which the profile will be created.</param>
        /// <param name="panelDepth">Depth of the solar module.</param>
        /// <param name="parentDepthOffset">Depth of parent mounting elements. Use this to e.g. create profiles on certain balcony types.</param>
        /// <param name="vertical">Set to true to select the vertical mounting profile.</param>
        /// <param name="lowerProfile">Set to true to select the lower horizontal mounting profile.</param>
        /// <returns>Mounting profile solid.</returns>
        public Solid CreateProfileSolid(Line3 axis, double panelDepth, double parentDepthOffset, bool vertical, bool lowerProfile = false)
        {
            // A missing axis or one of near-zero length would give a degenerate sweep, so no solid
            // is built.
            if (axis == null || Util.NearZero(axis.Length)) {
                return null;
            }
            // Asking for the lower profile also needs profileH to be loaded, because the
            // non-vertical check runs first. A null is returned when either of them is missing.
            if ((vertical && this.profileV == null) || (!vertical && this.profileH == null) || (lowerProfile && this.profileHLower == null)) {
                return null;
            }
            Poly3 _profil = null;
            if (vertical) {
                _profil = this.profileV.GetPoly3(true);
            } else {
                if (lowerProfile) {
                    _profil = this.profileHLower.GetPoly3(true);
                } else {
                    _profil = this.profileH.GetPoly3(true);
                }
            }
            if (_profil == null || !_profil.IsValid) {
                return null;
            }
            // The vertical offset only applies to vertical profiles. Horizontal and lower
            // horizontal profiles both use offsetH, and if offsetV is null for a vertical profile,
            // offsetH is used instead.
            if (vertical && this.offsetV != null) {
                _profil.Translate(this.offsetV);
            } else {
                if (this.offsetH != null) {
                    _profil.Translate(this.offsetH);
                }
            }
            // The profile is first turned from the XY plane into the XZ plane so that it faces
            // along X, then a horizontal profile is turned a further quarter turn about Z. The
            // order matters because the offset was applied before these rotations.
            _profil.Rotate(Vector3.zeroVector, Vector3.unitX, -Util.PI_HALF);
            if (!vertical) {
                _profil.Rotate(Vector3.zeroVector, Vector3.unitZ, Util.PI_HALF);
            }
            // The base height starts at the panel's mid-plane, drops by the parent depth offset
            // and rises by the anchor height. Example: panelDepth 0.04, parentDepthOffset 0,
            // anchor height 0.12 gives -0.02 + 0.12 = 0.10 before the profile heights are added.
            double _z0 = -0.5*panelDepth - parentDepthOffset + this.hRoofAnchor;
            if (vertical) {
                if (this.IsProfileVerticalTop) {
                    // A vertical profile on top sits on the full horizontal profile, so its centre
                    // is the horizontal height plus half its own height.
                    _z0 += (this.pHeightH + 0.5*this.pHeightV);
                } else {
                    _z0 += (0.5*this.pHeightV);
                }
            } else {
                if (this.IsProfileHorizontalTop) {
                    // A horizontal profile on top sits on the full vertical profile, so its centre
                    // is the vertical height plus half its own height.
                    _z0 += (this.pHeightV + 0.5*(lowerProfile ? this.pHeightHLower : this.pHeightH));
                } else {
                    // The lower horizontal profile uses its own height, so a lower rail of a
                    // different size is centred on its own half height.
                    _z0 += (0.5*(lowerProfile ? this.ProfileHeightHLower : this.pHeightH));
                }
            }
            // Both ends of the axis are forced to the computed height, so the axis is changed in
            // place and any z the caller set is overwritten.
            axis.p1.z = _z0;
            axis.p2.z = _z0;
            _profil.Translate(axis.p1);
            Solid _sld = new Solid();
            // The sweep direction is the axis vector, so the solid's length equals the axis
            // length.
            _sld.Sweep(_profil, axis.p2 - axis.p1, 0, 0, 0);
            // Done.
            return _sld;
        }

        /// <summary>
        /// Copy local values to the destination instance.
        /// </summary>
        /// <param name="destination">Instance to write values to.</param>
        private void copyValues(RoofMountingData destination)
        {
            if (destination == null) {
                return;
            }
            destination.name = this.name;
            destination.comment = this.comment;
            
            // Copy file names.
            destination.fileH = this.fileH;
            destination.fileV = this.fileV;
            destination.fileEndClamp = this.fileEndClamp;
            destination.fileMidClamp = this.fileMidClamp;
            destination.fileRailClamp = this.fileRailClamp;
            destination.fileRoofHook = this.fileRoofHook;
            destination.fileShim = this.fileShim;
            // Copy offsets.
            destination.ProfileOffsetH = this.offsetH; 
            destination.ProfileOffsetV = this.offsetV; 
            destination.EndClampOffset = this.ecOffset;
            destination.MidClampOffset = this.mcOffset;
            destination.RailClampOffset = this.rcOffset;
            destination.RoofHookOffset = this.roOffset;
            destination.ShimOffset = this.shimOffset;
            // Copy mounting control values.
            destination.drH = this.drH;
            destination.drV = this.drV;
            destination.extMinH = this.extMinH;
            destination.extMinV = this.extMinV;
            destination.extHori = this.extHori;
            destination.extEndClampace = this.extEndClampace;
            destination.anchorDistH = this.anchorDistH;
            destination.anchorDistV = this.anchorDistV;
            destination.extHook = this.extHook;
            // Copy mounting extension values.
            destination.extMaxH = this.extMaxH;
            destination.extMaxV = this.extMaxV;
            destination.hRoofAnchor = this.hRoofAnchor;
            destination.flags = this.flags;
            destination.mountingFlags = this.mountingFlags;
            // An array of equal length is overwritten in place, otherwise a copy is made, so the
            // destination never shares the source's array.
            if (this.customParams != null) {
                if (destination.customParams != null) {
                    if (destination.customParams.Length == this.customParams.Length) {
                        for (int i = 0; i < this.customParams.Length; i++) {
                            destination.customParams[i] = this.customParams[i];
                        }
                    } else {
                        destination.customParams = (double[])this.customParams.Clone();
                    }
                } else {
                    destination.customParams = (double[])this.customParams.Clone();
                }
            } else {
                destination.customParams = null;
            }
            // Copy profiles to avoid unnecessary loading.
            if (this.profileH != null) {
                if (destination.profileH != null) {
                    destination.profileH.CopyValuesFrom(this.profileH);
                } else {
                    destination.profileH = new Profile2(this.profileH);
                }
            } else {
                destination.profileH = null;
            }
            if (this.profileHLower != null) {
                if (destination.profileHLower != null) {
                    destination.profileHLower.CopyValuesFrom(this.profileHLower);
                } else {
                    destination.profileHLower = new Profile2(this.profileHLower);
                }
            } else {
                destination.profileHLower = null;
            }
            if (this.profileV != null) {
                if (destination.profileV != null) {
                    destination.profileV.CopyValuesFrom(this.profileV);
                } else {
                    destination.profileV = new Profile2(this.profileV);
                }
            } else {
                destination.profileV = null;
            }
            // Copy profile info.
            destination.pHeightH = this.pHeightH;
            destination.pHeightV = this.pHeightV;
            destination.pHeightHLower = this.pHeightHLower;
            destination.rotAngle = this.rotAngle;
            destination.pWidthH = this.pWidthH;
            destination.pWidthHLower = this.pWidthHLower;
            destination.pWidthV = this.pWidthV;
            destination.fileHLower = this.fileHLower;           
        }

        /// <summary>
        /// Returns the name of this instance.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return this.name;
        }

        /// <summary>
        /// Compares this instance with the given object.
        /// </summary>
        /// <param name="obj">Object to be compared.</param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            if (obj == null) {
                return false;
            }
            RoofMountingData _inst = obj as RoofMountingData;
            if (_inst == null) {
                return false;
            }
            // Equality covers the identifier, the name and every part file, ignoring case. Numeric
            // settings, offsets and flags are not compared.
            return (string.Compare(this.Identifier, _inst.Identifier, StringComparison.OrdinalIgnoreCase) == 0) &&
                (string.Compare(this.name, _inst.name, StringComparison.OrdinalIgnoreCase) == 0) &&
                (string.Compare(this.fileH, _inst.fileH, StringComparison.OrdinalIgnoreCase) == 0) &&
                (string.Compare(this.fileV, _inst.fileV, StringComparison.OrdinalIgnoreCase) == 0) &&
                (string.Compare(this.fileEndClamp, _inst.fileEndClamp, StringComparison.OrdinalIgnoreCase) == 0) &&
                (string.Compare(this.fileMidClamp, _inst.fileMidClamp, StringComparison.OrdinalIgnoreCase) == 0) &&
                (string.Compare(this.fileRailClamp, _inst.fileRailClamp, StringComparison.OrdinalIgnoreCase) == 0) &&
                (string.Compare(this.fileShim, _inst.fileShim, StringComparison.OrdinalIgnoreCase) == 0) && 
                (string.Compare(this.fileHLower, _inst.fileHLower, StringComparison.OrdinalIgnoreCase) == 0) &&
                (string.Compare(this.fileRoofHook, _inst.fileRoofHook, StringComparison.OrdinalIgnoreCase) == 0);
        }

        /// <summary>
        /// Gets the hashcode of this instance.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // Strings are hashed ignoring case, as in Equals, and a null string hashes as zero. The default
            // instance leaves fileHLower null, and the empty instance leaves every file null.
            return (hashIgnoreCase(this.Identifier) ^ hashIgnoreCase(this.name) ^ hashIgnoreCase(this.fileH) ^ hashIgnoreCase(this.fileV) ^
                hashIgnoreCase(this.fileEndClamp) ^ hashIgnoreCase(this.fileMidClamp) ^ hashIgnoreCase(this.fileRailClamp) ^ hashIgnoreCase(this.fileShim) ^ 
                hashIgnoreCase(this.fileShim) ^ hashIgnoreCase(this.fileRoofHook) ^ hashIgnoreCase(this.fileHLower));
        }

        /// <summary>
        /// Returns the case-insensitive hash code of the given string, or zero for null.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private static int hashIgnoreCase(string value)
        {
            return value == null ? 0 : StringComparer.OrdinalIgnoreCase.GetHashCode(value);
        }

        /// <summary>
        /// Initializes the combobox with the stored mounting constructions. Uses the currently specified folders
        /// in the solar configuration to obtain the mounting data specification.
        /// </summary>
        /// <param name="comboBox">Instance to be initialized.</param>
        public static void InitializeComboBox(UniqueObjectComboBox<string> comboBox)
        {
            try {
                if (comboBox == null || GlobalConfig.SolarConfig == null) {
                    return;
                }
                comboBox.Items.Clear();
                // Add the empty profile first.
                comboBox.Items.Add(new RoofMountingData(true));
                CyConfigCategory _mountings = GlobalConfig.SolarConfig.Categories["Mounting"];
                if (_mountings == null) {
                    // If there is no category just add the default profiles.
                    comboBox.Items.Add(new RoofMountingData(false));
                    return;
                }
                CyConfigCategory _systems = _mountings.Categories["Systems"];
                if (_systems == null || _systems.Categories.Count == 0) {
                    // No systems.
                    return;
                }
                foreach (CyConfigCategory _subCategory in _systems.Categories) {
                    // The subcategory's item name becomes the identifier, and entries whose
                    // settings fail to read are left out.
                    RoofMountingData _mountingData = new RoofMountingData(_subCategory.ItemName);
                    if (_mountingData.ReadFromConfig(_subCategory)) {
                        comboBox.Items.Add(_mountingData);
                    }
                }
            } catch (Exception ex) {
                Logging.Log(null, ex);
            }
        }
        /// <summary>
        /// Converts the given profile path to an absolute path.
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        private static string ToAbsoluteProfilePath(string path)
        {
            IORegister _reg = IOManager.IORegistry[CyFileType.Profile];
            if (_reg != null) {
                return _reg.DefaultPaths.GetAbsolutePath(path);
            }
            // Without a profile register, the stored value is returned unresolved.
            return path;
        }

        /// <summary>
        /// Converts the given profile path to a relative path.
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        private static string ToRelativeProfilePath(string path)
        {
            if (string.IsNullOrEmpty(path)) {
                return null;
            }
            string _path = null;
            // A path to a file that does not exist gives null, which callers treat as "keep the
            // previous value".
            if (File.Exists(path)) {
                IORegister _reg = IOManager.IORegistry[CyFileType.Profile];
                if (_reg != null) {
                    _path = _reg.DefaultPaths.GetRelativePath(path);
                    // A file outside the default folders cannot be made relative, so its full path
                    // is kept.
                    if (_path == null) {
                        _path = path;
                    }
                } else {
                    _path = path;
                }
            }
            return _path;
        }
    }
}
