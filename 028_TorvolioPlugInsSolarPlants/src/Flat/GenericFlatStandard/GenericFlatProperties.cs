/*
 * Holds the settings of one flat-roof solar row type: profile file, stand model, module model,
 * spacing, clamp ids, slope and orientation. It stores them through ISerializable with a data
 * version, reads and writes them as configuration defaults, copies them between instances and adds
 * its own dialog page. CalcStandDistance(bool) is the central recomputation. It first runs the
 * parameterless overload for stand heights and slope data, then builds or loads the profile and
 * loads the stand and module scene nodes through a static path cache on GenericFlatElement. It
 * then rescales the module and completes the field size. The constructors, the copy step,
 * OnReconstructReferences and lazy getters all trigger it, so derived values follow the stored
 * fields.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.Security;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyPlugIn;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PlugIns.SolarPlants.Resources;

// ReSharper disable RedundantCheckBeforeAssignment
namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard
{
    /// <summary>
    /// The class version attribute and GetObjectData both use CurrentDataVersion, and the
    /// serialization constructor compares base.DataVersion against fixed thresholds to decide which
    /// later fields exist in the stream.
    /// </summary>
    [Serializable]
    [ClassVersion(GenericFlatProperties.CurrentDataVersion)]
    public class GenericFlatProperties : FlatRoofBaseProperties, ICyDialogPageProvider
    {
        /// <summary>
        /// Raising this means writing the new fields in GetObjectData and guarding their reads in
        /// the serialization constructor with a DataVersion check, as done for 103, 104 and 106.
        /// </summary>
        private const int CurrentDataVersion = 106;

        /// <summary>
        /// Size of the rectangular profile that CalcStandDistance builds when IsNewVersion is true
        /// or no profile file is available. ProfileHeightH and ProfileWidthH return these constants
        /// when IsNewVersion is true.
        /// </summary>
        private const double _profileHeightH = 0.04;

        private const double _profileWidthH = 0.06;

        #region Call Props 

        internal static readonly string STD_PedestalModelFile = "Pedestal.cyg";

        /// <summary>
        /// Default module model that the main constructor puts into the base objectFile field.
        /// CalcStandDistance loads the module scene node from ObjectFile.
        /// </summary>
        internal static readonly string STD_ObjectFile = "*\\Flat\\Solar_vertikal\\SV-235-2.cyg";

        internal static readonly double STD_ObjectWidth = 1.0;

        internal static readonly double STD_ObjectHeight = 1.6667;

        /// <summary>
        /// Only the first entry is used, as the constructor's and ReadDefaults' fallback profile
        /// file.
        /// </summary>
        internal static readonly string[] STR_ProfileFileHNames = new[] { "*\\GenericSolar\\FlatRoof.profile" };

        /// <summary>
        /// Kept relative to the profile default paths when possible. The ProfileFileH property
        /// converts it to and from an absolute path.
        /// </summary>
        private string _profileFileH;

        private string _standFile;

        private bool _standOnTheEnds;

        /// <summary>
        /// Built or loaded by CalcStandDistance and never serialized. CreateProfileSolid returns
        /// null until it is set.
        /// </summary>
        private Profile2 _profileH;

        /// <summary>
        /// Bounding-box height of _profileH, measured on each CalcStandDistance. It is reset to 0
        /// first, so it stays 0 when no profile could be made.
        /// </summary>
        private double _profileHeightHOld;

        /// <summary>
        /// Bounding-box width of _profileH. Unlike the height it is not reset, so it keeps its
        /// previous value when no profile is made. CreateProfileSolid also uses it as a y offset.
        /// </summary>
        private double _profileWidthHOld;

        // Data
        private ISceneNode _nodeStand;

        /// <summary>
        /// Stand heights come either from the fixed per-stand table or from the rotated module axis
        /// in CalcStandDistance, and are exposed read-only.
        /// </summary>
        private double _standHeight1;

        private double _standHeight2;

        /// <summary>
        /// Null until the first CalcStandDistance call creates it. The FieldSize getter triggers
        /// that lazily.
        /// </summary>
        private Vector2 _fieldSize;

        private ISceneNode _solarModule;

        /// <summary>
        /// Both initial values are overwritten by CalcStandDistance: from the stand table when
        /// IsNewVersion is false, and by the axis length and 0.48 otherwise.
        /// </summary>
        private double _standLengthY = 1.0;

        private double _axisDistance = 0.85;
        
        /// <summary>
        /// Clamp ids are kept as strings and are only present in serialized data from version 103
        /// on.
        /// </summary>
        private string _clampId = "1536";

        private string _midClampId = "2536";

        /// <summary>
        /// Decides whether height (horizontal) or width (vertical) lies along the sloped axis, and
        /// how module extents map to width, height and field size.
        /// </summary>
        private eModulOrientation _moduleOrientation;

        private ModulesDisplayFilter _moduleDisplaySettings;
        #endregion

        #region Call Props

        public string EndClampId
        {
            get { return _clampId; }
            set { _clampId = value; }
        }

        public string MidClampId
        {
            get { return _midClampId; }
            set { _midClampId = value; }
        }

        /// <summary>
        /// When IsNewVersion is false this returns the measured height of the loaded profile rather
        /// than the constant, so it is 0 until CalcStandDistance has run.
        /// </summary>
        public double ProfileHeightH
        {
            get
            {
                if (!IsNewVersion)
                    return _profileHeightHOld;

                return _profileHeightH;
            }
        }

        public double ProfileWidthH
        {
            get
            {
                if (!IsNewVersion)
                    return _profileWidthHOld;

                return _profileWidthH;
            }
        }

        /// <summary>
        /// Returns the same constant as the new-version ProfileHeightH. CalcStandDistance adds it
        /// to both coordinates of the axis end point.
        /// </summary>
        public double ProfileDepthH
        {
            get { return _profileHeightH; }
        }

        public ISceneNode NodeStand
        {
            get { return _nodeStand; }
            set { _nodeStand = value; }
        }

        public double StandHeight1
        {
            get { return _standHeight1; }
        }

        public double StandHeight2
        {
            get { return _standHeight2; }
        }

        public double StandLengthY
        {
            get { return _standLengthY; }
        }

        public ISceneNode SolarModule
        {
            get { return _solarModule; }
            set { _solarModule = value; }
        }

        /// <summary>
        /// Value in degrees. The setter only stores it, so stand heights, field size and
        /// ModulProjectionHeight reflect a change only after CalcStandDistance runs again.
        /// </summary>
        public double ModuleSlope
        {
            get { return _edgeSlopeDegree; }
            set { _edgeSlopeDegree = value; }
        }

        public double AxisDistance
        {
            get { return _axisDistance; }
        }

        internal eModulOrientation ModuleOrientation
        {
            get { return _moduleOrientation; }
            set { _moduleOrientation = value; }
        }
        #endregion
        
        /// <summary>
        /// Gap added to the field width in CalcStandDistance; for example, a module width of 1.0
        /// gives a field x of 1.05.
        /// </summary>
        private double _modulDist = 0.05;

        /// <summary>
        /// CalcStandDistance overwrites this with the field width for vertical modules with stands
        /// on the ends when IsNewVersion is false.
        /// </summary>
        private double _standDist = 1.02;

        private bool _shadowDistAuto = true;

        /// <summary>
        /// Slope in degrees. When IsNewVersion is false, the parameterless CalcStandDistance
        /// replaces it with the value fixed for the chosen stand file.
        /// </summary>
        private double _edgeSlopeDegree = 20;

        private bool _isOneTurn = true;
        
        public GenericFlatProperties():this(typeof(BaseSolarArea), 0)
        { }

        /// <summary>
        /// Sets the default files and module size and creates the display filter before
        /// CalcStandDistance. That call loads the profile and scene nodes right away, and it logs
        /// any failure instead of throwing.
        /// </summary>
        public GenericFlatProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
        {
            _profileFileH = STR_ProfileFileHNames[0];
            _standFile = STD_PedestalModelFile;
            objectFile = STD_ObjectFile;
            width = STD_ObjectWidth;
            height = STD_ObjectHeight;
            PeakPower = 250;
            _moduleDisplaySettings = new ModulesDisplayFilter();
            // Passing false keeps width, height and depth as set above rather than taking them
            // from the module model's extents.
            CalcStandDistance(false);
        }

        /// <summary>
        /// The base constructor copies the base data first. CopyProperties then copies this class's
        /// fields into the new instance and recomputes its derived values.
        /// </summary>
        public GenericFlatProperties(GenericFlatProperties source):base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            source.CopyProperties(this);
        }

        // Serialisierung-Konstruktor
        protected GenericFlatProperties(SerializationInfo info, StreamingContext content)
            : base(info, content)
        {
            try
            {
                // These six fields are read for every data version. A missing entry throws, which
                // the catch below logs, and the remaining fields keep their defaults.
                _profileFileH = info.GetString("profileFileH");
                _standFile = info.GetString("standFile");
                _standOnTheEnds = info.GetBoolean("standOnTheEnds");
                _modulDist = info.GetDouble("modulDistance");
                _standDist = info.GetDouble("standDistance");
                _shadowDistAuto = info.GetBoolean("shadowDistAuto");

                // Clamp ids exist only from data version 103 on, isOneTurn from 104 on, and the
                // module slope and orientation from 106 on. Older data keeps the field defaults.
                // Any read failure is logged, and the remaining fields also keep their defaults.
                if (base.DataVersion > 102)
                {
                    _clampId = info.GetString("clampId");
                    _midClampId = info.GetString("midClampId");
                }
                if (base.DataVersion > 103)
                    _isOneTurn = info.GetBoolean("isOneTurn");
                if (base.DataVersion > 105)
                {
                    _edgeSlopeDegree = info.GetDouble("moduleSlope");
                    _moduleOrientation = (eModulOrientation)info.GetValue("moduleOrientation", typeof(eModulOrientation));
                }
            }
            catch (Exception ex)
            {
                // Logging the exception lets deserialization continue with a partly filled object
                // instead of failing outright.
                Logging.Log(this, ex);
            }
        }
        
        /// <summary>
        /// Copying onto itself is a no-op. Any destination that is not a GenericFlatProperties is
        /// rejected, because CopyProperties needs this class's fields.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            var castedDestination = destination as GenericFlatProperties;
            if (castedDestination == null)
                throw new BaseArgumentException("Parameter has not type 'GenericFlatProperties'.",
                    "destination");

            // The base values are copied first. CopyProperties finishes by recalculating the
            // destination from the width and height it just received.
            base.CopyValuesTo(castedDestination);
            CopyProperties(castedDestination);
        }

        /// <summary>
        /// Returns false without touching anything when there is no category. Clamp ids, slope,
        /// orientation and isOneTurn are not read and keep their current values. Note that the
        /// fallbacks differ from the constructor's: PeakPower falls back to 0.0, not 250, and
        /// standOnTheEnds to true.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category == null)
                return false;

            // The base result is ignored, so this method returns true whenever a category exists.
            base.ReadDefaults(eventArgs);

            PeakPower = category.GetValue("PeakPower", 0.0);
            _profileFileH = category.GetValue("profileFileH", STR_ProfileFileHNames[0]);
            _standFile = category.GetValue("standFile", STD_PedestalModelFile);
            _modulDist = category.GetValue("modulDistance", _modulDist);
            _standDist = category.GetValue("standDistance", _standDist);

            _standOnTheEnds = category.GetValue("standOnTheEnds", true);
            _shadowDistAuto = category.GetValue("shadowDistAuto", true);

            return true;
        }

        /// <summary>
        /// Writes the same keys that ReadDefaults reads. The return value is the result of
        /// persisting the configuration, so true means the values were also saved.
        /// </summary>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category == null)
                return false;

            base.WriteDefaults(eventArgs);

            category.SetValue("PeakPower", PeakPower);
            category.SetValue("profileFileH", _profileFileH);
            category.SetValue("standFile", _standFile);
            category.SetValue("modulDistance", _modulDist);
            category.SetValue("standDistance", _standDist);
            category.SetValue("standOnTheEnds", _standOnTheEnds);
            category.SetValue("shadowDistAuto", _shadowDistAuto);
            return category.Configuration.PersistChanges();
        }

        public bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
                return false;

            // The page gets this instance as its data reference, so edits on it act on these
            // fields directly.
            var page = new GenericFlatPropertiesPage();
            page.SetDataReference(this);
            page.ListImage = Resources.Images.imgSolarPlant32;
            page.TreeImage = Resources.Images.imgSolarPlant16;
            page.Text = Resources.Strings.strGenericFlatRoofSingular;

            // The page is nested under the given parent node if there is one; otherwise it is
            // added at the top level of the page container.
            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(page);
            else
                args.PageContainer.PageNodes.Add(page);

            return true;
        }

        /// <summary>
        /// Goes through the copy constructor, which shares the scene node references and
        /// recalculates the derived values.
        /// </summary>
        public override object Clone()
        {
            return new GenericFlatProperties(this);
        }

        // Serialisierung
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // base.DataVersion is set to the current version before anything is written. Every
            // field that the reading constructor guards by version is written below without a
            // condition.
            base.DataVersion = CurrentDataVersion;

            base.GetObjectData(info, context);
            info.AddValue("profileFileH", _profileFileH);
            info.AddValue("standFile", _standFile);
            info.AddValue("standOnTheEnds", _standOnTheEnds);
            info.AddValue("modulDistance", _modulDist);
            info.AddValue("standDistance", _standDist);
            info.AddValue("shadowDistAuto", _shadowDistAuto);
            info.AddValue("clampId", _clampId);
            info.AddValue("midClampId", _midClampId);
            info.AddValue("isOneTurn", _isOneTurn);
            info.AddValue("moduleSlope", _edgeSlopeDegree);
            // The enum is stored as an object, and the serialization constructor reads it back
            // with GetValue and the enum type.
            info.AddValue("moduleOrientation", _moduleOrientation);
        }

        #region Overrided

        public override void InitRebuild()
        {
        }

        /// <summary>
        /// Tells the base class which element type to create for rows of this kind.
        /// </summary>
        public override Type RowElementType
        {
            get { return typeof(GenericFlatElement); }
        }

        /// <summary>
        /// Height of the tilted module: its extent along the slope times sin(slope). For example, a
        /// horizontal module of width 1.0 at 20° gives 0.342. A missing module node triggers a
        /// recalculation first, which may change the slope and size.
        /// </summary>
        public override double ModulProjectionHeight
        {
            get
            {
                if (_solarModule == null)
                    CalcStandDistance(false);
                if (_moduleOrientation == eModulOrientation.horizontal)
                    return width * Math.Sin(_edgeSlopeDegree * Math.PI / 180.0);
                else
                    return height * Math.Sin(_edgeSlopeDegree * Math.PI / 180.0);
            }
        }

        /// <summary>
        /// The call resolves to the parameterless overload, so this lazy path creates the field
        /// size and stand data without loading any profile or scene node.
        /// </summary>
        public override Vector2 FieldSize
        {
            get
            {
                if (_fieldSize == null)
                    CalcStandDistance();

                return _fieldSize;
            }
        }
        #endregion

        #region ISolarElementTypeInfo Member

        public string TypeName
        {
            get { return Resources.Strings.strModule0; }
        }

        public string ModuleFile
        {
            get { return ObjectFile; }
        }

        public string StandFile
        {
            get { return _standFile; }
            set { _standFile = value; }
        }

        /// <summary>
        /// Only the Standard mounting type has a profile. Every other direction yields null.
        /// </summary>
        public string GetProfileFile(eProfileMountingType direction)
        {
            if (direction != eProfileMountingType.Standard)
                return null;

            return ProfileFileH;
        }
        #endregion

        /// <summary>
        /// The scene nodes, the profile and the field size are not serialized, so they are rebuilt
        /// here once the base references are restored.
        /// </summary>
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
            CalcStandDistance(false);
        }

        #region Standard Property


        /// <summary>
        /// Gibt an, ob das Gestell an Anfang und Ende von Array
        /// platziert wird
        /// </summary>
        public bool StandOnTheEnds
        {
            // Reports true for data where IsNewVersion is false, whatever is stored.
            get { return !IsNewVersion || _standOnTheEnds; }
            set { _standOnTheEnds = value; }
        }

        /// <summary>
        /// Der Abstand in Feldbreite zwischen 2 Modulen
        /// </summary>
        public double ModuleDistance
        {
            get { return _modulDist; }
            set { _modulDist = value; }
        }

        /// <summary>
        /// Der Abstand in Feldlänge zwischen 2 Modulen in Standart mode
        /// </summary>
        public double StandDistance
        {
            get { return _standDist; }
            set { _standDist = value; }
        }

        /// <summary>
        /// Zeigt in welchem Modus Abstand eingestelt wird
        /// </summary>
        public bool ShadowDistAuto
        {
            get { return _shadowDistAuto; }
            set { _shadowDistAuto = value; }
        }

        /// <summary>
        /// The getter returns the stored relative name as an absolute path, or an empty string when
        /// none is set.
        /// </summary>
        public string ProfileFileH
        {
            get
            {
                if (!String.IsNullOrEmpty(_profileFileH))
                    return GetFullProfileFileName(_profileFileH);

                return String.Empty;
            }
            set
            {
                // A null or empty value is stored as is, which clears the profile.
                // CalcStandDistance then uses the rectangular fallback.
                if (String.IsNullOrEmpty(value))
                {
                    _profileFileH = value;
                    return;
                }

                // An absolute path to a file that does not exist gives null here, so the previous
                // value is kept.
                string r = GetRelativProfileFileName(value);
                if (String.IsNullOrEmpty(r) == false)
                    _profileFileH = r;
            }
        }

        public ModulesDisplayFilter ModulesDisplayFilter
        {
            get { return _moduleDisplaySettings; }
            set { _moduleDisplaySettings = value; }
        }
        #endregion

        /// <summary>
        /// When IsNewVersion is false, this picks fixed dimensions, slope and orientation from the
        /// stand file name. Otherwise it derives the stand heights from the module axis rotated by
        /// the current slope, and it leaves the field size to the other overload.
        /// </summary>
        internal void CalcStandDistance()
        {
            if (_fieldSize == null)
                _fieldSize = new Vector2();
            if (!IsNewVersion)
            {
                // Pedestal.cyg is the default stand file, so a new instance takes this branch when
                // IsNewVersion is false. Its slope is atan2(186, 517), about 19.8°.
                if (_standFile == @"259_586_20.cyg" || _standFile == @"Pedestal.cyg")
                {
                    _fieldSize.x = 2.04;
                    _fieldSize.y = .517;
                    _edgeSlopeDegree = Math.Atan2(186.0, 517.0) * 180.0 / Math.PI;
                    _standHeight1 = .201;
                    _standHeight2 = .387;
                    _standLengthY = .517;
                    _axisDistance = .48;
                    _moduleOrientation = eModulOrientation.horizontal;
                }
                else if (_standFile == @"259_587_20.cyg" || _standFile == @"VerticalPedestal.cyg")
                {
                    // Here the slope is atan2(313, 864), about 19.9°.
                    _fieldSize.x = 1.02;
                    _fieldSize.y = .864;
                    _edgeSlopeDegree = Math.Atan2(313.0, 864.0) * 180.0 / Math.PI;
                    _standHeight1 = .247;
                    _standHeight2 = .56;
                    _standLengthY = .864;
                    _axisDistance = .85;
                    _moduleOrientation = eModulOrientation.vertical;
                }
                else if (_standFile == @"259_588_30.cyg")
                {
                    // Here the slope is atan2(456, 796), about 29.8°.
                    _fieldSize.x = 1.02;
                    _fieldSize.y = .796;
                    _edgeSlopeDegree = Math.Atan2(456.0, 796.0) * 180.0 / Math.PI;
                    _standHeight1 = .312;
                    _standHeight2 = .768;
                    _standLengthY = .796;
                    _axisDistance = .85;
                    _moduleOrientation = eModulOrientation.vertical;
                }
                else
                {
                    // Any other stand file, including a null one, uses the horizontal dimensions
                    // with a slope of atan2(96, 517), about 10.5°.
                    _fieldSize.x = 2.04;
                    _fieldSize.y = .517;
                    _edgeSlopeDegree = Math.Atan2(96.0, 517.0) * 180.0 / Math.PI;
                    _standHeight1 = .201;
                    _standHeight2 = .387;
                    _standLengthY = .517;
                    _axisDistance = .48;
                    _moduleOrientation = eModulOrientation.horizontal;
                }
            }
            else
            {
                // The axis length is the module extent along the slope: height for horizontal
                // modules and width for vertical ones.
                Line2 axis = new Line2(new Vector2(0.0, 0.0), new Vector2(_moduleOrientation == eModulOrientation.horizontal ? height : width, 0.0));
                axis.Rotate(axis.p1, Util.DegreesToRadians(_edgeSlopeDegree));
                Vector2 b = axis.CreateCollinearPoint(ProfileWidthH / 2);
                // The end point is moved by the profile depth in both x and y, and that same
                // constant is subtracted again below. The upper stand height therefore equals the
                // axis end's y whenever that y is not negative.
                Vector2 t = axis.p2 + new Vector2(ProfileDepthH, ProfileDepthH);

                _standHeight1 = b.y;
                _standHeight2 = Util.Abs(t.y - _profileHeightH);
                // The stand length is the full tilted axis length, for example 1.6667 for a
                // horizontal module of that height.
                _standLengthY = axis.Length;
                _axisDistance = 0.48;
            }
        }

        /// <summary>
        /// Relative names are returned unchanged. An existing absolute file becomes relative to the
        /// profile default paths when it lies under one, and stays absolute otherwise. A path that
        /// is neither relative nor an existing file gives null.
        /// </summary>
        internal static string GetRelativProfileFileName(string fileName)
        {
            if (String.IsNullOrEmpty(fileName))
                return null;

            string profileFile = null;
            if (PathListItem.IsRelativePath(fileName))
            {
                profileFile = fileName;
                return profileFile;
            }
            else if (File.Exists(fileName))
            {
                IFileTypeCategory profileExtCateg = IOManager.IOCategories[AECCategoryType.ProfileCategory];
                if (profileExtCateg != null)
                    profileFile = profileExtCateg.DefaultPaths.GetRelativePath(fileName) ??
                                  fileName;
                else
                    profileFile = fileName;
            }

            return profileFile;
        }

        /// <summary>
        /// Without a profile IO category the name is returned unchanged, so it stays relative.
        /// </summary>
        internal static string GetFullProfileFileName(string filename)
        {
            var profileCateg = IOManager.IOCategories[AECCategoryType.ProfileCategory];
            if (profileCateg != null)
                return profileCateg.DefaultPaths.GetAbsolutePath(filename);

            return filename;
        }

        /// <summary>
        /// Sweeps the profile along the axis into a solid, and returns null for a missing or
        /// zero-length axis or when no profile has been built yet.
        /// </summary>
        public Solid CreateProfileSolid(Line3 axis, double slope, bool backAxis = false)
        {
            if (axis == null || axis.Length.NearZero())
                return null;

            if (_profileH == null)
                return null;

            Poly3 poly3 = _profileH.GetPoly3(true, (Util.WindingRule)(-1));
            if (!IsNewVersion)
            {
                // Here the slope is used through its cosine and sine, so it is expected in
                // radians, not in the degrees of ModuleSlope.
                var mat = Matrix4.RotationY(0, -1) * Matrix4.RotationX(Math.Cos(slope), Math.Sin(slope)) *
                          Matrix4.Translation(axis.p1);

                poly3.Transform(mat);
            }
            else
            {
                // In this branch the slope argument plays no part. The profile is lifted by half
                // its bounding-box width in z and shifted by the old measured width in y.
                var heightOffset = poly3.GetBBox().Width / 2;
                var mat = Matrix4.RotationY(0, -1) * Matrix4.RotationX(Math.Cos(0), Math.Sin(0)) *
                          Matrix4.Translation(new Vector3(axis.p1.x, axis.p1.y + _profileWidthHOld, axis.p1.z + heightOffset));

                poly3.Transform(mat);
            }

            poly3.Closed = true;

            Solid solid = new Solid();

            // The sweep direction and length come from the axis vector, so the solid spans exactly
            // from p1 to p2.
            solid.Sweep(poly3, axis.p2 - axis.p1, 0, 0, 0);
            solid.GetBounds();

            return solid;
        }

        /// <summary>
        /// The steps run in a fixed order: geometry first, then the profile, the stand node, the
        /// module node, and finally the field size. Every failure is caught. Passing true makes the
        /// module's own extents replace width, height and depth when IsNewVersion is true.
        /// </summary>
        internal void CalcStandDistance(bool isNewModule = false)
        {
            try
            {
                CalcStandDistance();

                IFileTypeCategory profileCateg = IOManager.IOCategories[AECCategoryType.ProfileCategory];
                // Without a profile category or IO register the method stops here, so the stand
                // and module nodes and the field size keep their earlier state.
                if (profileCateg == null || profileCateg.IORegister == null) return;

                ProfileLoader loader = 
                    profileCateg.IORegister.FindLoaderByExtension("test.profile") as ProfileLoader;
                if (loader == null) return;

                string profilePath = ProfileFileH;
                // A missing or unset profile file, or IsNewVersion being true, gives a rectangle
                // of the constant height and width instead of loading a file.
                if (String.IsNullOrEmpty(profilePath) == true || File.Exists(profilePath) == false ||
                    IsNewVersion)
                {
                    _profileH = new Profile2(Poly2.CreateShapeRectangular(_profileHeightH, _profileWidthH));
                }
                else
                    _profileH = loader.Load(profilePath) as Profile2;
                _profileHeightHOld = 0;
                if (_profileH != null)
                {
                    _profileHeightHOld = _profileH.GetBBox().Height;
                    _profileWidthHOld = _profileH.GetBBox().Width;
                }
                try
                {
                    // The stand model is looked up in the plug-in data path under the stands
                    // folder, using the stored stand file name.
                    string modelPath = Path.Combine(SolarPlants.PlugInDataPath, SolarPlants.StandsFolder);
                    modelPath = Path.Combine(modelPath, _standFile);

                    // Es ist jetz ueber alle Elementer also immer gleiche Szenenleute ... nicht Effizient
                    if (String.Compare(GenericFlatElement.cachedText1, modelPath,
                                       StringComparison.OrdinalIgnoreCase) != 0 || _nodeStand == null)
                    {
                        // The cache path is static on GenericFlatElement, so an instance that
                        // already holds a node for a cached path keeps it. The old node is
                        // disposed before the new one is loaded, and a missing file leaves the
                        // current node in place.
                        if (File.Exists(modelPath))
                        {
                            if (_nodeStand != null)
                                SceneManager.DisposeSceneNode(_nodeStand);

                            _nodeStand = SceneManager.LoadSceneNode(modelPath);
                            _nodeStand.GetWorldExtends();
                            _nodeStand.HardCenterObject();
                            GenericFlatElement.cachedText1 = modelPath;
                        }
                    }
                }
                catch
                {
                    // Any stand loading failure clears the stand file and the cached path, so a
                    // later call does not treat the old path as loaded.
                    _standFile = null;
                    GenericFlatElement.cachedText1 = "";
                }

                try
                {
                    // The module path is used exactly as ObjectFile returns it, with no base
                    // folder added.
                    string modelPath = ObjectFile;
                    if (String.Compare(GenericFlatElement.cachedText2, modelPath, StringComparison.OrdinalIgnoreCase) !=
                        0 || _solarModule == null)
                    {
                        if (File.Exists(modelPath))
                        {
                            if (_solarModule != null)
                                SceneManager.DisposeSceneNode(_solarModule);

                            _solarModule = SceneManager.LoadSceneNode(modelPath);
                            _solarModule.HardCenterObject();

                            // The render count and the cached path are stored statically, so all
                            // elements of this type share them.
                            GenericFlatElement.SolarModuleFileRenderCount = SolarPlants.GetRenderableObjects2(_solarModule);

                            GenericFlatElement.cachedText2 = modelPath;
                        }
                    }

                    if (_solarModule != null)
                    {
                        var extend = _solarModule.GetWorldExtends();

                        if (extend != null)
                        {
                            // An infinite x extent means the measured bounds cannot be used. The
                            // module is then reloaded once and measured again.
                            if (double.IsInfinity(extend.x))
                            {
                                SceneManager.DisposeSceneNode(_solarModule);
                                _solarModule = SceneManager.LoadSceneNode(modelPath);
                                _solarModule.HardCenterObject();

                                GenericFlatElement.SolarModuleFileRenderCount = SolarPlants.GetRenderableObjects2(_solarModule);

                                GenericFlatElement.cachedText2 = modelPath;

                                extend = _solarModule.GetWorldExtends();
                            }
                            if (IsNewVersion)
                            {
                                extend = _solarModule.GetWorldExtends();
                                // For a new module the model's y extent becomes the width and its
                                // x extent the height before the scaling below.
                                if (isNewModule)
                                {
                                    width = extend.y;
                                    height = extend.x;
                                    depth = extend.z;
                                }
                                if (_moduleOrientation == eModulOrientation.vertical)
                                {

                                    // A vertical module is scaled so that its x extent matches
                                    // height and its y extent matches width. For example, with
                                    // height 1.6667 and an x extent of 1.6, x is scaled by about
                                    // 1.042. The sizes are then read back from the scaled model.
                                    _solarModule.TransformControl.ScaleBy(height / extend.x, width/extend.y, depth / extend.z);
                                    extend = _solarModule.GetWorldExtends();
                                    width = extend.y;
                                    height = extend.x;
                                }
                                else
                                {
                                    _solarModule.TransformControl.ScaleBy(width / extend.x, height / extend.y, depth / extend.z); 
                                    extend = _solarModule.GetWorldExtends();
                                    width = extend.x;
                                    height = extend.y;
                                }
                            }
                            // Depth always comes from the model's z extent, even when IsNewVersion
                            // is false.
                            depth = extend.z;
                            // the rows' 2D module outline, of the module as it is scaled
                            GenericFlatElement.moduleReplacement2D = SolarPlants.RetrieveV2dObjects(_solarModule);
                        }

                        // When IsNewVersion is true, horizontal modules put width along the
                        // field's x and height along y, and vertical modules swap them. When it is
                        // false, the mapping is the reverse.
                        if (_moduleOrientation == eModulOrientation.horizontal)
                        {
                            _fieldSize.x = IsNewVersion ? width : height;
                            _fieldSize.y = IsNewVersion ? height : width;
                        }
                        else
                        {
                            _fieldSize.x = width;
                            _fieldSize.y = height;
                            _fieldSize.x = IsNewVersion ? height : width;
                            _fieldSize.y = IsNewVersion ? width : height;
                        }

                        // The field depth is projected by the slope relative to the parent slope,
                        // which is subtracted in radians. For example, a y of 1.0 at 20° with a
                        // parent slope of 0 gives about 0.940.
                        _fieldSize.y = _fieldSize.y * Math.Cos(Util.DegreesToRadians(_edgeSlopeDegree) - ParentSlope);
                        _fieldSize.x += _modulDist;

                        // Only in this case does the stand distance follow the field width, which
                        // is module width plus gap.
                        if (_moduleOrientation == eModulOrientation.vertical && _standOnTheEnds && !IsNewVersion)
                        {
                            _standDist = _fieldSize.x;
                        }
                    }
                }
                catch
                {
                    // Any failure while loading or measuring the module clears the stand file and
                    // the stand cache, not the module cache.
                    _standFile = null;
                    GenericFlatElement.cachedText1 = "";
                }
            }
            catch (Exception ex)
            {
                // Any failure outside the inner blocks, such as the profile loader, is logged as a
                // warning and leaves all fields as they were at that point.
                Logging.Log(null, "Invalid setup - Pedestal object data not found!", ex, LoggingType.Warning);
            }
        }

        /// <summary>
        /// Both scene nodes are shared by reference with the destination, not reloaded. The profile
        /// and field size are not copied; the final call rebuilds them from the copied fields.
        /// </summary>
        private void CopyProperties(GenericFlatProperties destination)
        {
            destination._profileFileH = _profileFileH;
            destination._standFile = _standFile;
            destination._nodeStand = _nodeStand;
            destination._solarModule = _solarModule;
            destination._modulDist = _modulDist;
            destination._standDist = _standDist;
            destination._standOnTheEnds = _standOnTheEnds;
            destination._shadowDistAuto = _shadowDistAuto;
            destination._clampId = _clampId;
            destination._midClampId = _midClampId;
            destination._moduleDisplaySettings = _moduleDisplaySettings;
            destination._isOneTurn = _isOneTurn;

            destination.width = width;
            destination.height = height;
            destination.depth = depth;
            destination._edgeSlopeDegree = _edgeSlopeDegree;
            destination._moduleOrientation = _moduleOrientation;
            destination.CalcStandDistance(false);
        }
    }
}
