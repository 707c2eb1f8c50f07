/*
 * Holds the settings of a solar plant mounted on a rafter roof and drives the computation of its
 * mounting layout. Values enter in three ways: dialog defaults read from and written to a config
 * category, binary serialization whose later fields are gated by the stored DataVersion, and
 * copying between instances through CopyToDestination, which the copy constructor, Clone and
 * CopyValuesTo all use. ComputeMountingResult and CheckMountingResult first trim the rafter axes
 * to the plant's rafter range in PrepareRafterAxes, which also refreshes rafterDistance, and then
 * pass each mounting area to the shared RafterMountingSystems instance together with this object.
 * The invalidIndizies list holds grid index pairs that CheckMountingResult resets at its start and
 * EditMountingGridAllocation marks on the plant's mounting grid at its end.
 * CalculatePlantDirection derives the panel direction and roof pitch from the parent roof crease
 * and the document's north arrow.
 */
using System;
using System.Collections.Generic;
using CyUtil = Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.PlugIns.SolarPlants;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PlugIns.SolarPlants.Tools;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Serialization;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath.Collections;
using System.Linq;
using System.IO;

namespace Torvolio.PlugIns.SolarPlants
{
    /// <summary>
    /// Base Class for any Solar Plants standing on a rafter roof system.
    /// </summary>
    [Serializable]
    [ClassVersion(114)]
    public class BaseRoofSolarPlantProperties : BaseProperties, IExtendedPlantProperties, ICyDialogDefaultsProvider, IPlantPartsList
    {
        #region fields
        /// <summary>
        /// Parts list of the plant; CopyToDestination copies its values into the destination's own
        /// list rather than sharing the object.
        /// </summary>
        private PlantPartsList partsList;
        /// <summary>
        /// Module and anchor presets; GetValidClamps and ReplaceMissingModule read its Module
        /// without a null check, so both need a module selected first.
        /// </summary>
        private SystemPreSettings systemSettings;
        /// <summary>
        /// Roof pitch in whole degrees; CalculatePlantDirection overwrites it with the crease pitch
        /// converted from radians and rounded, e.g. 0.6109 rad becomes 35.
        /// </summary>
        private int roofPitch;
        /// <summary>
        /// Panel direction in radians, brought into the range 0 to 2π whenever
        /// CalculatePlantDirection sets it.
        /// </summary>
        private double direction;
        /// <summary>
        /// The four extension values come from the dialog defaults (0.05 and 0.3 when a key is
        /// missing) and are serialized and copied; UpdateProperties writes its own fixed 0.025
        /// minimums into the plant's MountingData independently of them.
        /// </summary>
        private double minExt;
        private double minExtVer;
        private double maxExt;
        private double maxExtVer;
        /// <summary>
        /// Measured anchor distances; restored only from data of version 113 or later, so older
        /// data leaves both at 0.
        /// </summary>
        private double realAnchorDistanceHori;
        private double realAnchorDistanceVert;
        /// <summary>
        /// Limits on the distance of the lower and upper anchors from the panel edges; ReadDefaults
        /// falls back to 1.0 for each.
        /// </summary>
        private double maxAnchorDist;
        private double maxAnchorDistVer;
        /// <summary>
        /// Anchor height above the roof surface; ReadDefaults falls back to 0.1.
        /// </summary>
        private double anchorHeight;
        /// <summary>
        /// Identifier of the chosen anchor item; ApplyAnchor sets it together with the anchor
        /// article in systemSettings.
        /// </summary>
        private string anchorId;
        /// <summary>
        /// Rail direction; only the Horizontal case makes GetValidAnchors compare an anchor's span
        /// with rafterDistance.
        /// </summary>
        private MountingDirection profileDirection;
        /// <summary>
        /// Rail spacings in X and Y; ReadDefaults falls back to 0.02 for each.
        /// </summary>
        private double distanceX;
        private double distanceY;
        /// <summary>
        /// Matched against each anchor's RoofCladdingTypes flags in GetValidAnchors; restored only
        /// from version 108 data onward.
        /// </summary>
        private RoofCladdingType roofCladdingType;
        private bool freezeDistanceX;
        private bool freezeDistanceY;
        /// <summary>
        /// Each entry is a pair [first, second] indexing the two dimensions of the plant's mounting
        /// grid; pairs outside the grid are skipped when cells are reset or marked.
        /// </summary>
        private List<int[]> invalidIndizies;
        private double offsetZ;
        /// <summary>
        /// When true, anchors and clamps flagged as archive items stay in the lists built by
        /// GetValidAnchors and GetValidClamps.
        /// </summary>
        private bool withArchive;
        /// <summary>
        /// Not part of the serialized data: the deserialization constructor always starts it empty,
        /// and CopyToDestination gives the destination a new list with the same items.
        /// </summary>
        private List<MountingProfileItem> validProfiles;
        /// <summary>
        /// Serialized as an int from data version 114 on.
        /// </summary>
        private eRoofCreaseAxisType mountingType;
        /// <summary>
        /// Set back to No by UpdateProperties and ResetInvalidFlags; UpdateProperties sets Module
        /// when no module is selected.
        /// </summary>
        private InvalidFlags invalidFlags;
        private bool calculateOptLaying;
        /// <summary>
        /// Not serialized, so every deserialization starts with a new empty filter; the copy
        /// constructor copies it separately from CopyToDestination.
        /// </summary>
        protected ModulesDisplayFilter displayFilter;
        protected double offsetX;
        /// <summary>
        /// GetValidAnchors iterates its Anchors directly, and GetValidClamps needs it to be a
        /// RoofMountingProfileSystem to return any clamps.
        /// </summary>
        protected BaseRoofMountingSystem mountingSystem;
        protected int maxModulesX;
        protected int maxModulesY;
        /// <summary>
        /// 1 uses every rafter, 2 every second one; the constructor and ReadDefaults start it at 1.
        /// </summary>
        protected int rafterStep;
        /// <summary>
        /// Largest x gap between neighbouring rafter axes in the plant's range; every
        /// PrepareRafterAxes call that reaches its trimming resets it to 0 first, so it stays 0
        /// with fewer than two axes left.
        /// </summary>
        protected double rafterDistance;
        protected bool systemSupportsOptLaying;
        #endregion

        #region constants

        /// <summary>
        /// Written into DataVersion by GetObjectData; the deserialization constructor reads the
        /// later keys only when the stored version exceeds each gate, so a new key needs both a
        /// raised value here and a matching gate there.
        /// </summary>
        private const int DATA_VERSION = 114;
        /// <summary>
        /// Default distance between panel and roof top
        /// </summary>
        private const double defaultMinExt = 0.05d;
        /// <summary>
        /// Default distance between panel and roof rafter
        /// </summary>
        private const double defaultMinExtVer = 0.05d;
        /// <summary>
        /// Default distance between horizontal anchors (Error 56)
        /// </summary>
        private const double defaultMaxExt = 0.3d;
        /// <summary>
        /// Default distance between vertical anchors (Error 56)
        /// </summary>
        private const double defaultMaxExtVer = 0.3d;
        /// <summary>
        /// Horizontal distance between bottom anchor and panel direction
        /// </summary>
        private const double defaultMaxAnchorDist = 1.0d;
        /// <summary>
        /// Vertical distance between panel direction and upper anchor
        /// </summary>
        private const double defaultMaxAnchorDistVer = 1.0d;
        /// <summary>
        /// Distance Clamp mounting height.
        /// </summary>
        private const double defaultAnchorHeight = 0.1d;
        /// <summary>
        /// s. default.cfg
        /// </summary>
        private const MountingDirection defaultProfileDirection = MountingDirection.Horizontal;
        /// <summary>
        /// Default value if system supports optional laying (e.g. clayside)
        /// </summary>
        public static bool SystemSupportsOptLaying = false;
        /// <summary>
        /// Anchor identifier set by the constructor and used by ReadDefaults when the category has
        /// no "AnchorId".
        /// </summary>
        private const string DEFAULTANCHORVAL = "3536";
        #endregion

        #region constructors
        /// <summary>
        /// Constructor
        /// </summary>
        public BaseRoofSolarPlantProperties()
            : base(typeof(BaseSolarPlant), 0)
        {
            // Every collection is created here so later code can iterate invalidIndizies and
            // validProfiles without null checks; the pitch starts at 40 degrees until
            // CalculatePlantDirection replaces it.
            partsList = new PlantPartsList();
            systemSettings = new SystemPreSettings();
            rafterStep = 1;
            anchorId = DEFAULTANCHORVAL;
            profileDirection = MountingDirection.Horizontal;
            DisplayFilter = new ModulesDisplayFilter();
            invalidIndizies = new List<int[]>();
            roofPitch = 40;
            validProfiles = new List<MountingProfileItem>();
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        protected BaseRoofSolarPlantProperties(BaseRoofSolarPlantProperties source)
            : base(source)
        {
            // Empty containers are created first because CopyToDestination copies into the
            // destination's existing parts list and settings instead of replacing them.
            partsList = new PlantPartsList();
            // The display filter is handled here since CopyToDestination does not copy it; a
            // source without a filter yields a new empty one.
            if (source.DisplayFilter == null)
                DisplayFilter = new ModulesDisplayFilter();
            else
                DisplayFilter = new ModulesDisplayFilter(source.DisplayFilter);
            systemSettings = new SystemPreSettings();
            invalidIndizies = new List<int[]>();
            validProfiles = new List<MountingProfileItem>();
            // The source copies itself into this new instance, which now owns the containers
            // created above.
            source.CopyToDestination(this);
        }

        /// <summary>
        /// Special serialization constructor. Recommended for readonly fields.
        /// </summary>
        /// <param name="info">serialization info</param>
        /// <param name="context">streaming context</param>
        /// <exception cref="System.ArgumentNullException">thrown if info is null</exception>
        protected BaseRoofSolarPlantProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
            // Any missing key throws out of this block, so the fields read before the failure keep
            // their values, the rest keep their defaults, and the exception is only logged.
            try
            {
                partsList = (PlantPartsList)info.GetValue("PartsList", typeof(PlantPartsList));
                systemSettings = (SystemPreSettings)info.GetValue("systemSettings", typeof(SystemPreSettings));
                direction = info.GetDouble("direction");
                minExt = info.GetDouble("MinExtensionHori");
                minExtVer = info.GetDouble("MinExtensionVert");
                maxExt = info.GetDouble("MaxExtensionHori");
                maxExtVer = info.GetDouble("MaxExtensionVert");
                maxAnchorDist = info.GetDouble("MaxAnchorDistanceHori");
                maxAnchorDistVer = info.GetDouble("MaxAnchorDistanceVert");
                anchorHeight = info.GetDouble("AnchorMountingHeight");
                roofPitch = info.GetInt32("RoofPitch");
                anchorId = info.GetString("AnchorId");
                profileDirection = (MountingDirection)info.GetValue("ProfileDirection", typeof(MountingDirection));
                // This gate compares the stored DataVersion, like the blocks below.
                if (this.DataVersion > 105)
                {
                    // Example: version 108 data passes the gates at 105, 106 and 107, skips the
                    // later ones, and so ends with an empty invalidIndizies list and
                    // rafterDistance 0.
                    rafterStep = info.GetInt32("RafterStep");
                    distanceX = info.GetDouble("DistanceX");
                    distanceY = info.GetDouble("DistanceY");
                }
                if (this.DataVersion > 106)
                {
                    // Goes through the internal properties, which assign the same fields directly.
                    MaxModulesX = info.GetInt32("MaxModulesX");
                    MaxModulesY = info.GetInt32("MaxModulesY");
                }
                if (this.DataVersion > 107)
                {
                    roofCladdingType = (RoofCladdingType)info.GetValue("CladdingType", typeof(RoofCladdingType));
                }
                if (this.DataVersion > 108)
                {
                    freezeDistanceX = info.GetBoolean("FreezeDistancX");
                    freezeDistanceY = info.GetBoolean("FreezeDistancY");
                    offsetZ = info.GetDouble("offsetZ");
                }
                if (this.DataVersion > 109)
                {
                    invalidIndizies = info.GetValue("InvalidIndizies", typeof(List<int[]>)) as List<int[]>;
                }
                else
                {
                    // Data up to version 109 has no grid list, so an empty one is used.
                    invalidIndizies = new List<int[]>();
                }
                if (this.DataVersion > 112)
                {
                    this.rafterDistance = info.GetDouble("rafterDistance");
                    realAnchorDistanceHori = info.GetDouble("realAnchorDistanceHori");
                    realAnchorDistanceVert = info.GetDouble("realAnchorDistanceVert");
                    // The flags are read as an int and cast back to InvalidFlags.
                    invalidFlags = (InvalidFlags) info.GetInt32("invalidFlags");
                    withArchive = info.GetBoolean("withArchive");
                }
                if (this.DataVersion > 113)
                {
                    this.calculateOptLaying = info.GetBoolean("calculateOptLaying");
                }
                if (this.DataVersion > 113)
                {
                    // The mounting type is read as an int, matching the int that GetObjectData
                    // writes.
                    mountingType = (eRoofCreaseAxisType) info.GetInt32("mountingType");
                }
            }
            catch (Exception exc)
            {
                // A failure before the grid list was read would otherwise leave it null for
                // CheckMountingResult and EditMountingGridAllocation.
                if (invalidIndizies == null)
                    invalidIndizies = new List<int[]>();
                Logging.Log(this, exc);
            }
            // Neither the valid profiles nor the display filter are in the stream, so both start
            // fresh after every deserialization.
            validProfiles = new List<MountingProfileItem>();
            DisplayFilter = new ModulesDisplayFilter();
        }
        #endregion

        #region standard methods
        /// <summary>
        /// Clone object as deep copy.
        /// </summary>
        /// <returns>cloned object</returns>
        public override object Clone()
        {
            // Copies through the copy constructor, which builds a BaseRoofSolarPlantProperties
            // even when called on a subclass instance unless the subclass overrides Clone.
            return new BaseRoofSolarPlantProperties(this);
        }

        /// <summary>
        /// Populates a <see cref="System.Runtime.Serialization.SerializationInfo"/> with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">serialization info</param>
        /// <param name="context">streaming context</param>
        /// <exception cref="System.ArgumentNullException">thrown if info is null</exception>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // The current version is stamped before the base writes DataVersion, so reading this
            // data back passes every version gate in the deserialization constructor.
            DataVersion = BaseRoofSolarPlantProperties.DATA_VERSION;
            base.GetObjectData(info, context);
            info.AddValue("mountingSystem", mountingSystem);
            // Key names must match those in the deserialization constructor exactly, including
            // "FreezeDistancX" and "FreezeDistancY" as spelled.
            info.AddValue("PartsList", partsList);
            info.AddValue("systemSettings", systemSettings);
            info.AddValue("direction", direction);
            info.AddValue("MinExtensionHori", minExt);
            info.AddValue("MinExtensionVert", minExtVer);
            info.AddValue("MaxExtensionHori", maxExt);
            info.AddValue("MaxExtensionVert", maxExtVer);
            info.AddValue("MaxAnchorDistanceHori", maxAnchorDist);
            info.AddValue("MaxAnchorDistanceVert", maxAnchorDistVer);
            info.AddValue("AnchorMountingHeight", anchorHeight);
            info.AddValue("RoofPitch", roofPitch);
            info.AddValue("AnchorId", anchorId);
            info.AddValue("ProfileDirection", profileDirection);
            info.AddValue("RafterStep", rafterStep);
            info.AddValue("DistanceX", distanceX);
            info.AddValue("DistanceY", distanceY);
            info.AddValue("MaxModulesX", maxModulesX);
            info.AddValue("MaxModulesY", maxModulesY);
            info.AddValue("CladdingType", roofCladdingType);
            info.AddValue("FreezeDistancX", freezeDistanceX);
            info.AddValue("FreezeDistancY", freezeDistanceY);
            info.AddValue("offsetZ", offsetZ);
            info.AddValue("InvalidIndizies", invalidIndizies);
            info.AddValue("rafterDistance", rafterDistance);
            info.AddValue("realAnchorDistanceVert", realAnchorDistanceVert);
            info.AddValue("realAnchorDistanceHori", realAnchorDistanceHori);
            info.AddValue("invalidFlags", invalidFlags);
            info.AddValue("withArchive", withArchive);
            info.AddValue("calculateOptLaying", this.calculateOptLaying);
            // Cast to int to match the GetInt32 read in the deserialization constructor.
            info.AddValue("mountingType", (int)mountingType);
        }

        /// <summary>
        /// Copies all <see cref="CyDialogData"/> values to the destination.
        /// </summary>
        /// <param name="destination">copy destination</param>
        /// <exception cref="System.ArgumentNullException">thrown if <paramref name="Destination"/> is null</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // A null destination throws, and copying onto the same instance is skipped.
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;
            // Only a BaseRoofSolarPlantProperties or a subclass is accepted; any other
            // CyDialogData throws an argument exception.
            BaseRoofSolarPlantProperties destBGenericRoofPlantProps = destination as BaseRoofSolarPlantProperties;
            if (destBGenericRoofPlantProps == null)
                throw new BaseArgumentException("Parameter has not type 'BaseGenericRoofPlantProperties'.", "destination");
            CopyToDestination(destBGenericRoofPlantProps);
        }

        /// <summary>
        /// Copies all values of this instance to the destination.
        /// </summary>
        /// <param name="destination">copy destination</param>
        private void CopyToDestination(BaseRoofSolarPlantProperties destination)
        {
            // The parts list and system settings are copied into objects the destination already
            // owns, so the destination must have both, as the copy constructor ensures.
            partsList.CopyValuesTo(destination.partsList);
            // If this instance has no settings, it builds its own from the destination's and the
            // destination's settings are left as they were.
            if (systemSettings == null)
                systemSettings = new SystemPreSettings(destination.systemSettings);
            else
                systemSettings.CopyValuesTo(destination.systemSettings);
            destination.roofPitch = roofPitch;
            destination.direction = direction;
            destination.minExt = minExt;
            destination.minExtVer = minExtVer;
            destination.maxExt = maxExt;
            destination.maxExtVer = maxExtVer;
            destination.maxAnchorDist = maxAnchorDist;
            destination.maxAnchorDistVer = maxAnchorDistVer;
            destination.anchorHeight = anchorHeight;
            destination.anchorId = anchorId;
            destination.profileDirection = profileDirection;
            destination.rafterStep = rafterStep;
            destination.distanceX = distanceX;
            destination.distanceY = distanceY;
            destination.maxModulesX = maxModulesX;
            destination.maxModulesY = maxModulesY;
            destination.roofCladdingType = roofCladdingType;
            destination.freezeDistanceX = freezeDistanceX;
            destination.freezeDistanceY = freezeDistanceY;
            destination.offsetZ = offsetZ;
            // The grid list and valid profiles get new list objects, so a later Clear or Add on
            // one instance leaves the other's list alone, while the int arrays inside are shared.
            destination.invalidIndizies = new List<int[]>(invalidIndizies);
            destination.rafterDistance = rafterDistance;
            destination.realAnchorDistanceHori = realAnchorDistanceHori;
            destination.realAnchorDistanceVert = realAnchorDistanceVert;
            destination.invalidFlags = invalidFlags;
            destination.withArchive = withArchive;
            destination.validProfiles = new List<MountingProfileItem>(ValidProfiles);
            destination.calculateOptLaying = calculateOptLaying;
            destination.mountingType = mountingType;
        }

        /// <summary>
        /// Recomputes direction and pitch once the object has been deserialized.
        /// </summary>
        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();
            // After the base finishes, a Parent that is a BaseSolarPlant with a roof crease
            // replaces the stored direction and pitch with values from the current geometry;
            // otherwise they stay as read.
            BaseSolarPlant plant = this.Parent as BaseSolarPlant;
            CalculatePlantDirection(plant);
        }
        #endregion

        #region properties
        /// <summary>
        /// Gets or sets the plant's partslist.
        /// </summary>
        public PlantPartsList PartsList
        {
            get { return partsList; }
            set { partsList = value; }
        }

        /// <summary>
        /// Gets or sets the plant's system settings.
        /// </summary>
        public SystemPreSettings SystemSettings
        {
            get { return systemSettings; }
            set { systemSettings = value; }
        }

        /// <summary>
        /// Gets or sets the roof pitch in degrees. [abstract]
        /// </summary>
        public int RoofPitch
        {
            // Values set here hold only until CalculatePlantDirection runs again, e.g. from
            // UpdateProperties or after deserialization.
            get { return roofPitch; }
            set { roofPitch = value; }
        }

        /// <summary>
        /// Gets or sets the plant's mounting system.
        /// </summary>
        public BaseRoofMountingSystem MountingSystem
        {
            get { return mountingSystem; }
            set { mountingSystem = value; }
        }

        /// <summary>
        /// Gets or sets the direction, the panels are pointing to.
        /// </summary>
        public double Direction
        {
            // Radians; values set here are not wrapped into 0 to 2π, unlike those from
            // CalculatePlantDirection.
            get
            {
                return direction;
            }
            set
            {
                direction = value;
            }
        }

        /// <summary>
        /// Gets or sets the minimum distance between the panel and the roof's top.
        /// </summary>
        public double MinExtensionHori
        {
            get
            {
                return minExt;
            }
            set
            {
                minExt = value;
            }
        }

        /// <summary>
        /// Gets or sets the minimum distance between the panel and the roof's rafter.
        /// </summary>
        public double MinExtensionVert
        {
            get
            {
                return minExtVer;
            }
            set
            {
                minExtVer = value;
            }
        }

        /// <summary>
        /// Gets or sets the maximum distance between two anchors.
        /// </summary>
        public double MaxExtensionHori
        {
            get
            {
                return this.maxExt;
            }
            set
            {
                
                this.maxExt = value;
            }
        }
        /// <summary>
        /// Gets or sets the maximum distance between two anchors.
        /// </summary>
        public double MaxExtensionVert
        {
            get
            {
                return this.maxExtVer;
            }
            set
            {
                this.maxExtVer = value;
            }
        }

        /// <summary>
        /// Gets or sets the max distance of the lower anchor to the panel's lower edge.
        /// </summary>
        public double MaxAnchorDistanceLower
        {
            get
            {
                return maxAnchorDist;
            }
            set
            {
                maxAnchorDist = value;
            }
        }

        /// <summary>
        /// Gets or sets the max distance of the upper anchor to the panel's upper edge.
        /// </summary>
        public double MaxAnchorDistanceUpper
        {
            get
            {
                return maxAnchorDistVer;
            }
            set
            {
                maxAnchorDistVer = value;
            }
        }

        /// <summary>
        /// Gets or sets the Real Anchordistnce hori for anchor-horizontal
        /// </summary>
        public double RealAnchorDistanceLower
        {
            get
            {
                return realAnchorDistanceHori;
            }
            set
            {
                realAnchorDistanceHori = value;
            }
        }

        /// <summary>
        /// Gets or sets the Real Anchortdistance vert for anchor-vertical
        /// </summary>
        public double RealAnchorDistanceUpper
        {
            get
            {
                return realAnchorDistanceVert;
            }
            set
            {
                realAnchorDistanceVert = value;
            }
        }

        /// <summary>
        /// Gets or sets the anchor's height above the roof's surface.
        /// </summary>
        public double AnchorMountingHeight
        {
            get
            {
                return anchorHeight;
            }
            set
            {
                anchorHeight = value;
            }
        }

        /// <summary>
        /// Gets or sets the direction of the roof's profile rails.
        /// </summary>
        public MountingDirection ProfileDirection
        {
            get
            {
                return profileDirection;
            }
            set
            {
                profileDirection = value;
            }
        }
        /// <summary>
        /// Gets or sets the identifier of the anchor item used.
        /// </summary>
        public string AnchorId
        {
            get
            {
                return anchorId;
            }
            set
            {
                anchorId = value;
            }
        }
        /// <summary>
        /// 1 bedeutet jeden ersten Spannt wird genutzt, 2 jeden zweiten Spannt usw
        /// </summary>
        public int RafterStep
        {
            get
            {
                return rafterStep;
            }
            set
            {
                rafterStep = value;
            }
        }

        /// <summary>
        /// Gets or sets Distance of Rails given by DIN vertikal
        /// </summary>
        public double DistanceX
        {
            get { return distanceX; }
            set { distanceX = value; }
        }

        /// <summary>
        /// Gets or sets Distance of Rails given by DIN Horizountal
        /// </summary>
        public double DistanceY
        {
            get { return distanceY; }
            set { distanceY = value; }
        }

        /// <summary>
        /// Gets or sets an all invalid positions of the grid.
        /// </summary>
        public List<int[]> InvalidIndizies
        {
            // Replacing the list also changes which cells CheckMountingResult resets and
            // EditMountingGridAllocation marks.
            get
            {
                return invalidIndizies;
            }
            set
            {
                invalidIndizies = value;
            }
        }

        /// <summary>
        /// Restored only from version 107 data; older data leaves both maximums at 0.
        /// </summary>
        internal int MaxModulesX
        {
            get { return maxModulesX; }
            set { maxModulesX = value; }
        }

        internal int MaxModulesY
        {
            get { return maxModulesY; }
            set { maxModulesY = value; }
        }

        /// <summary>
        /// Both freeze flags are restored only from version 109 data onward.
        /// </summary>
        internal bool FreezeDistancX
        {
            get { return freezeDistanceX; }
            set { freezeDistanceX = value; }
        }

        internal bool FreezeDistancY
        {
            get { return freezeDistanceY; }
            set { freezeDistanceY = value; }
        }

        internal InvalidFlags InvalidFlags
        {
            get { return invalidFlags; }
            set { invalidFlags = value; }
        }

        internal bool WithArchive
        {
            get { return withArchive; }
            set { withArchive = value; }
        }

        internal double RafterDistance
        {
            get { return rafterDistance; }
            set { rafterDistance = value; }
        }

        /// <summary>
        /// Read-only reference; CopyToDestination gives the destination a new list with the same
        /// items.
        /// </summary>
        internal List<MountingProfileItem> ValidProfiles
        {
            get { return validProfiles; }
        }

        internal ModulesDisplayFilter DisplayFilter
        {
            get { return displayFilter; }
            set { displayFilter = value; }
        }
        #endregion

        #region IExtendedPlantProperties Member
        /// <summary>
        /// Reads default values. Returns false if values had been set default return false.
        /// </summary>
        /// <param name="eventArgs">Event argument holding the config category.</param>
        /// <remarks>
        /// Should not be virtual because of problems with serialization at customer process.
        /// </remarks>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Without a config category nothing changes and false is returned; otherwise every
            // field listed is overwritten, with the constants as fallbacks for missing keys, e.g.
            // MaxExtensionHori becomes 0.3 when the category lacks it.
            CyConfigCategory cat = eventArgs.ConfigCategory;
            if (cat == null)
            {
                return false;
            }
            minExt = cat.GetValue<double>("MinExtensionHori", defaultMinExt);
            minExtVer = cat.GetValue<double>("MinExtensionVert", defaultMinExtVer);
            maxExt = cat.GetValue<double>("MaxExtensionHori", defaultMaxExt);
            maxExtVer =  cat.GetValue<double>("MaxExtensionVert", defaultMaxExtVer);
            maxAnchorDist = cat.GetValue<double>("MaxAnchorDistanceHori", defaultMaxAnchorDist);
            maxAnchorDistVer = cat.GetValue<double>("MaxAnchorDistanceVert", defaultMaxAnchorDistVer);
            anchorHeight = cat.GetValue<double>("AnchorMountingHeight", defaultAnchorHeight);
            anchorId = cat.GetValue<string>("AnchorId", DEFAULTANCHORVAL);
            profileDirection = cat.GetValue<MountingDirection>("ProfileDirection", defaultProfileDirection);
            // Rafter step and rail spacings have inline fallbacks of 1 and 0.02.
            rafterStep = cat.GetValue<int>("RafterStep", 1);
            distanceX = cat.GetValue<double>("DistanceX", 0.02);
            distanceY = cat.GetValue<double>("DistanceY", 0.02);
            return true;
        }

        /// <summary>
        /// Writes default values. Returns false if values had been set default return false.
        /// </summary>
        /// <param name="eventArgs">Event argument holding the config category.</param>
        /// <remarks>
        /// Should not be virtual because of problems with serialization at customer process.
        /// </remarks>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Uses the same keys as ReadDefaults, so values written here are what a later
            // ReadDefaults returns.
            CyConfigCategory cat = eventArgs.ConfigCategory;
            if (cat == null)
            {
                return false;
            }
            cat.SetValue("MinExtensionHori", minExt);
            cat.SetValue("MinExtensionVert", minExtVer);
            cat.SetValue("MaxExtensionHori", maxExt);
            cat.SetValue("MaxExtensionVert", maxExtVer);
            cat.SetValue("MaxAnchorDistanceHori", maxAnchorDist);
            cat.SetValue("MaxAnchorDistanceVert", maxAnchorDistVer);
            cat.SetValue("AnchorMountingHeight", anchorHeight);
            cat.SetValue("AnchorId", anchorId);
            cat.SetValue("ProfileDirection", profileDirection);
            cat.SetValue("RafterStep", rafterStep);
            cat.SetValue("DistanceX", distanceX);
            cat.SetValue("DistanceY", distanceY);
            // The result of PersistChanges is returned, so a failed save reports false even though
            // the category already holds the new values.
            return cat.Configuration.PersistChanges();
        }

        /// <summary>
        /// Comutes the mounting result fo a mounting polygon.
        /// </summary>
        /// <param name="panelProps">panel properties</param>
        /// <param name="plantProps">plant properties</param>
        /// <param name="rafterAxes">3D-Axes of the rafters</param>
        /// <param name="parentDepthOffset">distance of the panel to its surface</param>
        /// <param name="transformation">3-dimensional transformation matrix</param>
        public virtual void ComputeMountingResult(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, Torvolio.CyMath.Collections.Line3List rafterAxes,
            double parentDepthOffset, Matrix4 transformation)
        {
            // Any null argument ends the call before state changes.
            if (panelProps == null || plantProps == null || rafterAxes == null || transformation == null)
                return;
            // The axes are prepared before the mounting data checks, so rafterDistance is
            // refreshed even when the method returns early below.
            Torvolio.CyMath.Collections.Line3List rafAxes = PrepareRafterAxes(rafterAxes, transformation);

            RoofMountingData mountingData = plantProps.MountingData;
            Poly2List mountingAreas = plantProps.MountingAreas;
            RoofMountingResult mountingResult = plantProps.MountingResult;
            if (mountingData == null || mountingAreas == null || mountingResult == null)
                return;
            try
            {
                // The result is cleared before the construction check, so a plant without mounting
                // construction ends with an empty result.
                mountingResult.Clear();
                if (!mountingData.HasMountingConstruction)
                    return;
                foreach (var item in mountingAreas)
                {
                    // Each area's bounding box goes into its Tag, and the shared
                    // RafterMountingSystems context is set up again for every area before that
                    // area is computed.
                    item.Tag = item.GetBBox();
                    RafterMountingSystems.Instance.InitializeContext(panelProps, plantProps, this, rafAxes, parentDepthOffset);
                    RafterMountingSystems.Instance.ComputeMountingResult(item);
                }
                // Module clamp positions are computed once after all areas, then rail clamp
                // positions from the result built up over the areas; an exception at any step is
                // logged and whatever was computed remains.
                RafterMountingSystems.Instance.ComputeModuleClampPositions();
                mountingResult.ComputeRailClampPositions(plantProps, panelProps);
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc);
            }
        }

        /// <summary>
        /// Berechnet die rafterDistance.
        /// </summary>
        /// <param name="rafterAxes"></param>
        /// <param name="transformation"></param>
        /// <returns></returns>
        private Torvolio.CyMath.Collections.Line3List PrepareRafterAxes(Line3List rafterAxes, Matrix4 transformation)
        {
            //Beginnt bei der ersten Sparre die im IsInside ist
            BaseSolarPlant plant = this.Parent as BaseSolarPlant;
            // Without a parent plant or with no axes an empty list is returned and rafterDistance
            // keeps its previous value.
            if (plant == null || rafterAxes.Count < 1)
                return new Line3List();

            // Works on a copy of the list transformed by the inverse of the given matrix, so the x
            // coordinates below are compared in the frame that matrix maps from.
            Torvolio.CyMath.Collections.Line3List rafAxes = rafterAxes.Copy();

            rafAxes.Transform(transformation.Inverse());
            this.rafterDistance = 0;
            // Example: 10 axes with FirstRafterIndex 2 leave 8; with LastRafterIndex 5,
            // removeLength is 8 - 1 - 5 = 2, so indices 6 and 7 go and 6 axes remain.
            // LastRafterIndex therefore counts within the already trimmed list.
            rafAxes.RemoveRange(0, plant.PlantProps.FirstRafterIndex);
            int removeLength = rafAxes.Count - 1 - plant.PlantProps.LastRafterIndex;
            if (plant.PlantProps.LastRafterIndex < rafAxes.Count)
                rafAxes.RemoveRange(plant.PlantProps.LastRafterIndex + 1, removeLength);
            // rafterDistance becomes the largest gap between neighbouring start points in x, e.g.
            // starts at 0, 0.8, 1.6 and 2.5 give 0.9; negative gaps never raise it above 0.
            for (int i = 1; i < rafAxes.Count; i++)
            {
                double dist = rafAxes[i].p1.x - rafAxes[i - 1].p1.x;
                if (this.rafterDistance < dist)
                    this.rafterDistance = dist;
            }
            return rafAxes;
        }

        /// <summary>
        /// Checks the mounting result, mark invalid modules and update mounting grid.
        /// </summary>
        /// <param name="panelProps">panel properties</param>
        /// <param name="plantProps">plant properties</param>
        /// <param name="rafterAxes">3D-Axes of the rafters</param>
        /// <param name="parentDepthOffset">distance of the panel to its surface</param>
        /// <param name="transformation">3-dimensional transformation matrix</param>
        public virtual void CheckMountingResult(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, Line3List rafterAxes,
            double parentDepthOffset, Matrix4 transformation)
        {
            // reset validators (for mounting grid)
            foreach (int[] item in invalidIndizies)
            {
                // Cells listed from the previous run are set back to 0; the loop stops at the
                // first pair outside the grid, leaving the cells of any later pairs unchanged.
                if (item[0] >= plantProps.MountingGrid.GetLength(0))
                    break;
                if (item[1] >= plantProps.MountingGrid.GetLength(1))
                    break;
                plantProps.MountingGrid[item[0], item[1]] = 0;
            }
            invalidIndizies.Clear();
            // The reset and clear come before the argument check, so the list is empty even when
            // the call returns early.
            if (panelProps == null || plantProps == null || rafterAxes == null || transformation == null)
                return;
            RoofMountingData mountingData = plantProps.MountingData;
            Poly2List mountingAreas = plantProps.MountingAreas;
            RoofMountingResult mountingResult = plantProps.MountingResult;
            if (mountingData == null || mountingAreas == null || mountingResult == null)
                return;
            try
            {
                mountingResult.Clear();
                if (!mountingData.HasMountingConstruction)
                    return;
                // Unlike ComputeMountingResult, the axes are prepared only after the mounting data
                // checks pass.
                Line3List rafAxes = PrepareRafterAxes(rafterAxes, transformation);
                foreach (var item in mountingAreas)
                {
                    item.Tag = item.GetBBox();
                    RafterMountingSystems.Instance.InitializeContext(panelProps, plantProps, this, rafAxes, parentDepthOffset);
                    // The result is cleared before each area, and when the shared instance reports
                    // NeedRebuild after the first pass, the area is cleared and computed once
                    // more.
                    plantProps.MountingResult.Clear();
                    RafterMountingSystems.Instance.ComputeMountingResult(item);
                    if (RafterMountingSystems.Instance.NeedRebuild)
                    {
                        plantProps.MountingResult.Clear();
                        RafterMountingSystems.Instance.ComputeMountingResult(item);
                    }
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc);
            }
            // Marking runs after the try block, so it also happens when the computation threw,
            // using whatever pairs the list holds by then.
            this.EditMountingGridAllocation(plantProps.MountingGrid);
        }


        /// <summary>
        /// Updates some poperties before mounting is computed, e.g. if profile direction or mounting system has changed.
        /// </summary>
        /// <param name="panelProps">panel properties</param>
        /// <param name="plantProps">plant properties</param>
        /// <param name="applyToGivenProps">indicates if the plant properties should be applied to the given. if true, some formpanel values maybe changed</param>
        public virtual void UpdateProperties(BaseSolarPanelProperties panelProps, BaseSolarPlantProperties plantProps, bool applyToGivenProps)
        {
            // Flags and offsetX are reset first, so after this base implementation the only flag
            // that can be set is Module.
            this.InvalidFlags = InvalidFlags.No;
            offsetX = 0;
            // A parent that is not a BaseSolarPlant leaves direction and pitch unchanged.
            CalculatePlantDirection(((CyDialogData)plantProps).Parent as BaseSolarPlant);

            // Clamp offsets are zeroed and the minimum extensions fixed at 0.025 on the plant's
            // MountingData, which must therefore be present.
            plantProps.MountingData.EndClampOffset = new Vector3();
            plantProps.MountingData.MidClampOffset = new Vector3();

            plantProps.MountingData.MinExtensionHori = 0.025;
            plantProps.MountingData.MinExtensionVert = 0.025;
            // A missing module marks these properties invalid with the Module flag.
            if (this.SystemSettings.Module == null)
            {
                this.InvalidFlags = InvalidFlags.Module;
            }
        }

        public virtual double CalculatePanelOffsetX(Matrix4 transform, double translationX, double panelWidth, bool fromRafter)
        {
            BaseSolarPlant plant = this.Parent as BaseSolarPlant;
            Vector3 direction = new Vector3();
            if (plant != null)
            {
                BaseRoofShapeEx roofShape = plant.Parent as BaseRoofShapeEx;
                if (roofShape != null)
                {
                    // The angle is the complement of the crease pitch, which is in radians.
                    double angle = CyMath.Constants.PIover2 - plant.ParentRoofCrease.Pitch;
                    // z is the cladding thickness measured vertically through a layer tilted by
                    // the pitch, and catetus the other leg, equal to thickness times tan(pitch);
                    // e.g. thickness 0.03 at 45° gives z ≈ 0.0424 and catetus 0.03.
                    double z = roofShape.RoofProps.CladdingProps.CladdingThickness / CyMath.Util.Cos(plant.ParentRoofCrease.Pitch);
                    double catetus = CyMath.Util.Sqrt(z * z - roofShape.RoofProps.CladdingProps.CladdingThickness * roofShape.RoofProps.CladdingProps.CladdingThickness);

                    direction.z = catetus * CyMath.Util.Cos(angle) + 2;
                    direction.y = catetus * CyMath.Util.Sin(angle) + 2;
                }
            }
            return 0;
        }

        public virtual void EditMountingGridAllocation(Torvolio.CaltaRa.Elements.RoofPanels.MountingGridFieldFlags[,] mountingGrid)
        {
            // Every in-range pair gets AllyByRule; pairs beyond either dimension are skipped, and
            // an exception from one entry, such as a negative index or a null pair, is swallowed
            // so the remaining entries are still processed.
            foreach (int[] indizies in invalidIndizies)
            {
                try
                {
                    if (indizies[0] < mountingGrid.GetLength(0) && indizies[1] < mountingGrid.GetLength(1))
                        mountingGrid[indizies[0], indizies[1]] = Torvolio.CaltaRa.Elements.RoofPanels.MountingGridFieldFlags.AllyByRule;
                }
                catch { }
            }
        }

        /// <summary>
        /// Empty in this class; subclasses can override it to react to plant changes.
        /// </summary>
        public virtual void PlantChanged()
        { }
        #endregion
        /// <summary>
        /// Getter for the grid's drag and drop offset.
        /// </summary>
        public Torvolio.CyMath.Vector3 CursorOffset { get; internal set; }

        /// <summary>
        /// Restored only from version 114 data; only code in this assembly can set it.
        /// </summary>
        public bool CalculateOptLaying
        {
            get { return this.calculateOptLaying; }
            internal set { this.calculateOptLaying = value; }
        }

        /// <summary>
        /// Indicates if profile plan can be enabled within the ContextGrid.
        /// </summary>
        public bool AllowContextProfilePlan
        {
            // Always false in this class.
            get
            {
                return false;
            }
        }

        public virtual void BeforeRebuild(Line3List rafterAxes, Matrix4 mat)
        {
            // Empties the grid list and refreshes rafterDistance; the trimmed axes returned by
            // PrepareRafterAxes are discarded.
            invalidIndizies.Clear();
            PrepareRafterAxes(rafterAxes, mat);
        }

        /// <summary>
        /// Edit the position of a single module and lock current position.
        /// </summary>
        public void EditModulLayout()
        {
            // No active document makes this a no-op, while a document without an active view
            // throws.
            if (Application.ActiveDocument == null)
                return;
            IView view = Application.ActiveView;
            if (view == null)
                throw new BaseNullReferenceException("Application.ActiveView");
            // The tool is built for the active document and foil and pushed on the view document's
            // tool stack.
            ToolRemovePanel dt = new ToolRemovePanel(Application.ActiveDocument, view.ActiveFoil);
            view.Document.ToolStack.Push(dt, true);
        }

        /// <summary>
        /// Virtual so subclasses can derive the mounting type instead of storing it.
        /// </summary>
        public virtual eRoofCreaseAxisType MountingType
        {
            get { return mountingType; }
            set { mountingType = value; }
        }

        public double OffsetZ
        {
            get { return offsetZ; }
            set { offsetZ = value; }
        }

        public void ReplaceMissingModule(BaseSolarPanelProperties panelProps)
        {
            // Example: a module file Modules/A.obj makes the panel point to Modules/Archiv/A.obj;
            // GetDirectoryName gives null for a root path, and then nothing changes.
            string path = Path.GetDirectoryName(systemSettings.Module.ObjectFile);
            if (path != null)
            {
                string archivPath = Path.Combine(path, "Archiv");
                panelProps.ObjectFile = Path.Combine(archivPath, Path.GetFileName(systemSettings.Module.ObjectFile));
                // The module is then looked up again in PartsListHandler.Panels by its article
                // number and replaces the current one.
                systemSettings.Module = PartsListHandler.Panels.Find(panel => panel.ArticleNumber == systemSettings.Module.ArticleNumber);
            }
        }


        public virtual double CalculateOverhang(double realDistance, bool vertical)
        {
            // Returns the plant's maximum extension for the requested direction, or 1.0 when the
            // parent is not a BaseSolarPlant.
            BaseSolarPlant plant = this.Parent as BaseSolarPlant;
            if (plant != null)
            {
                if (!vertical)
                    return plant.PlantProps.MountingData.MaxExtensionHori;
                else
                    return plant.PlantProps.MountingData.MaxExtensionVert;
            }
            return 1.0;
        }

        public void CreateProfilePlan()
        {
        }

        /// <summary>
        /// Gets the anchors of the mounting system that fit the cladding type, the rafter distance and the archive setting.
        /// </summary>
        internal virtual CyUtil.Collections.BaseList<MountingSystemItem> GetValidAnchors()
        {
            CyUtil.Collections.BaseList<MountingSystemItem> anchors = new CyUtil.Collections.BaseList<MountingSystemItem>();
            // Anchors whose cladding flags lack this plant's cladding type are dropped first.
            foreach (MountingAnchorItem anchor in mountingSystem.Anchors)
            {
                if (!anchor.RoofCladdingTypes.HasFlag(roofCladdingType))
                    continue;
                // With horizontal rails, an anchor with a non-zero MaxDistance not clearly above
                // rafterDistance is dropped: MaxDistance 0.8 with rafterDistance 0.9 gives -0.1 <
                // 1e-05 and is skipped, while MaxDistance 0 is kept.
                bool exceedsRafterDistance = ProfileDirection == MountingDirection.Horizontal
                    && CyMath.Util.Abs(anchor.MaxDistance) > 1e-05
                    && anchor.MaxDistance - rafterDistance < 1e-05;
                if (exceedsRafterDistance)
                    continue;
                // Archive anchors remain only when withArchive is set.
                if (withArchive || !anchor.IsArchive)
                    anchors.Add(anchor);
            }
            return anchors;
        }

        /// <summary>
        /// Computes direction and pitch of the plant from its roof crease and the north arrow.
        /// </summary>
        /// <param name="plant">plant</param>
        internal void CalculatePlantDirection(BaseSolarPlant plant)
        {
            // Needs a plant with a roof crease; otherwise direction and pitch keep their values.
            if (plant == null || plant.ParentRoofCrease == null)
                return;
            double northRotation = 0;
            // The first north arrow in the document that has NorthArrowProperties supplies the
            // rotation; without one the rotation stays 0.
            foreach (IBaseObject obj in ((BGroup)plant.Document.FoilShell).BaseObjectList)
            {
                if (!(obj is BNorthArrow))
                    continue;
                NorthArrowProperties arrowProps = obj.Properties.GetTypedObject(typeof(NorthArrowProperties)) as NorthArrowProperties;
                if (arrowProps != null)
                {
                    northRotation = arrowProps.Rotation;
                    break;
                }
            }
            Vector3 normal = plant.ParentRoofCrease.GetCreaseNormal();
            // Example: crease normal (0, -1) gives atan2 = -π/2, plus π/2 is 0; a north rotation
            // of -0.5 gives -0.5, which the loop below raises to about 5.783.
            direction = CyMath.Util.Atan2(normal.y, normal.x) + Math.PI / 2;
            direction += northRotation;
            // Exactly 2π is kept, since only values above it are reduced.
            while (direction < 0)
                direction += 2 * Math.PI;
            while (direction > 2 * Math.PI)
                direction -= 2 * Math.PI;
            // The crease pitch is in radians and is stored as rounded degrees.
            roofPitch = CyMath.Util.RoundToInt(CyMath.Util.RadiansToDegrees(plant.ParentRoofCrease.Pitch));
        }

        /// <summary>
        /// Gets the default panel orientation.
        /// </summary>
        internal virtual PanelOrientation GetDefaultPanelOrientation()
        {
            // Base plants use Fit; subclasses override it to choose another orientation.
            return PanelOrientation.Fit;
        }

        /// <summary>
        /// Gets the clamps usable with the selected module.
        /// </summary>
        /// <param name="endClamps">usable end clamps</param>
        /// <returns>usable mid clamps</returns>
        internal virtual List<MountingClampItem> GetValidClamps(out List<MountingClampItem> endClamps)
        {
            // Without a RoofMountingProfileSystem both lists come back empty.
            RoofMountingProfileSystem profileSystem = mountingSystem as RoofMountingProfileSystem;
            endClamps = new List<MountingClampItem>();
            List<MountingClampItem> midClamps = new List<MountingClampItem>();
            if (profileSystem == null)
                return midClamps;

            // The selected module must be set, since its clamp lists and article name are read
            // directly.
            ModuleArticle module = systemSettings.Module;
            // When the module names no end clamps, the profile system's clamps are kept if archive
            // rules allow and their ModuleType is empty or appears in the module's article name.
            if (module.EndClamps.Count == 0)
            {
                foreach (MountingClampItem clamp in profileSystem.Clamps)
                {
                    if ((withArchive || !clamp.IsArchive) && (string.IsNullOrEmpty(clamp.ModuleType) || module.ArticleName.Contains(clamp.ModuleType)))
                        endClamps.Add(clamp);
                }
            }
            else
            {
                // Otherwise only clamps whose identifiers the module lists are taken, with archive
                // and module type not checked.
                foreach (MountingClampItem clamp in profileSystem.Clamps)
                {
                    if (module.EndClamps.Contains(clamp.Identifier))
                        endClamps.Add(clamp);
                }
                // If none of the module's listed identifiers match, the profile system's full
                // clamp list is used.
                if (endClamps.Count == 0)
                    endClamps = profileSystem.Clamps;
            }

            // Mid clamps follow the same rules as end clamps, including the fallback to the full
            // list.
            if (module.MidClamps.Count == 0)
            {
                foreach (MountingClampItem clamp in profileSystem.MidClamps)
                {
                    if ((withArchive || !clamp.IsArchive) && (string.IsNullOrEmpty(clamp.ModuleType) || module.ArticleName.Contains(clamp.ModuleType)))
                        midClamps.Add(clamp);
                }
                return midClamps;
            }
            foreach (MountingClampItem clamp in profileSystem.MidClamps)
            {
                if (module.MidClamps.Contains(clamp.Identifier))
                    midClamps.Add(clamp);
            }
            return midClamps.Count > 0 ? midClamps : profileSystem.MidClamps;
        }

        internal virtual void ResetInvalidFlags()
        {
            // Clears every flag, including Module set by UpdateProperties.
            invalidFlags = InvalidFlags.No;
        }

        internal void ApplyAnchor(string systemId, string anchorIdentifier, string anchorArticleNumber)
        {
            // Sets the anchor identifier and passes the article number to the system settings in
            // one step.
            anchorId = anchorIdentifier;
            systemSettings.SetAnchorArticle(anchorArticleNumber);
        }
    }
}
