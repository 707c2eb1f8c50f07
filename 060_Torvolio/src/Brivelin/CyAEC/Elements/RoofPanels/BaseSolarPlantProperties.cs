/*
 * Stores the settings of a rectangular grid of solar panels on a roof area and works out from them
 * which grid cells carry a module, where the grid sits, and the mounting layout. The counts and
 * spacings set the grid size, and _mountingGrid keeps one flag value per cell, resized whenever a
 * count changes. ComputeGridAndAreas moves the roof area, holes and rafter axes into the plant's
 * local frame through the inverse transformation, picks a rafter range and _offset, then has
 * CalculateModules flag the cells before it builds _mountingAreas and _mountingHoles.
 * ComputeMountingResult needs those areas and runs each one through the axis, anchor and clamp
 * passes of _mountingResult. Copying, versioned serialization and dialog defaults keep the same
 * fields in step.
 */
using Brivelin.CyAEC.Elements.Roof;
using Brivelin.CyCore.Hatchures;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Util;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.Configuration;
using System;
using System.Runtime.Serialization;

namespace Brivelin.CyAEC.Elements.RoofPanels
{
    [Serializable]
    [ClassVersion(110)]
    public class BaseSolarPlantProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        #region Members
        /// <summary>
        /// Written as DataVersion by GetObjectData and matched by the ClassVersion attribute, so
        /// every key the deserializing constructor gates by version is present in newly saved data.
        /// </summary>
        private const int CurrentVersion = 110;

        /// <summary>
        /// Module columns; the first dimension of _mountingGrid follows this value through
        /// _checkDimensions.
        /// </summary>
        private int _countX;
        /// <summary>
        /// Module rows; the second dimension of _mountingGrid follows this value through
        /// _checkDimensions.
        /// </summary>
        private int _countY;
        /// <summary>
        /// Gap between neighbouring modules along x. It is added countX - 1 times to the plant
        /// width.
        /// </summary>
        private double _distanceX;
        /// <summary>
        /// Gap between neighbouring modules along y. It is added countY - 1 times to the plant
        /// height.
        /// </summary>
        private double _distanceY;
        /// <summary>
        /// Border distance used only when a neighbouring roof section is a gable end. There it
        /// moves the usable edge of the area before rafter axes are filtered.
        /// </summary>
        private double _areaBorder;

        private readonly LineProperties _elementLineProps;
        private readonly LineProperties _mountingLineProps;
        private readonly LineProperties _anchorLineProps;

        /// <summary>
        /// Not readonly, because the MountingData setter and _copyValuesTo can replace it. Whenever
        /// they do, _mountingResult is linked to the new instance.
        /// </summary>
        private RoofMountingData _mountingData;
        /// <summary>
        /// Readonly and cleared and refilled by ComputeMountingResult. It must always point at the
        /// current _mountingData.
        /// </summary>
        private readonly RoofMountingResult _mountingResult;
        /// <summary>
        /// One flag value per cell, indexed [x, y]. A value of 0 or the UserSetElement flag means
        /// the cell holds a module, as decided in GridFieldHasModule.
        /// </summary>
        private MountingGridFieldFlags[,] _mountingGrid;

        private readonly HatchFillProperties _elementFillProps;

        private readonly LineProperties _areaLineProps;
        private readonly HatchFillProperties _areaFillProps;
        private readonly LineProperties _holeLineProps;
        private readonly HatchFillProperties _holeFillProps;

        private bool _maxModules;

        /// <summary>
        /// Shift of the whole grid in local coordinates. ComputeGridAndAreas recomputes it unless
        /// _fixOffset is set.
        /// </summary>
        private Vector2 _offset;

        private bool _allowBuildingAtBorderArea;

        private StartEdge _startEdge;

        /// <summary>
        /// When true, ComputeGridAndAreas keeps the current _offset instead of resetting and
        /// recomputing it.
        /// </summary>
        private bool _fixOffset;

        /// <summary>
        /// Stays null until ComputeGridAndAreas runs without initOnly. While it is null,
        /// ComputeMountingResult returns with an empty result.
        /// </summary>
        private Poly2List _mountingAreas;
        /// <summary>
        /// Null whenever CalculateModules finds no excluded cell with a grown outline.
        /// </summary>
        private Poly2List _mountingHoles;

        /// <summary>
        /// Cached lazily by the ExtendedPlantProperties getter. ComputeGridAndAreas reads the field
        /// directly, so it only sees a value that was set or resolved earlier.
        /// </summary>
        private IExtendedPlantProperties _extPlantProps;

        /// <summary>
        /// Index of the first rafter axis kept for mounting. It is counted in ComputeGridAndAreas
        /// while leading axes are skipped.
        /// </summary>
        private int _firstRafterIndex;
        /// <summary>
        /// Index of the last kept rafter axis, measured after the leading axes are removed. A value
        /// of 0 is treated as unset and replaced with the last axis index.
        /// </summary>
        private int _lastRafterIndex;
        #endregion

        #region Constructors
        public BaseSolarPlantProperties() : base(typeof(BaseSolarPlant), 0)
        {

            _countX = 5;
            _countY = 3;
            _distanceX = 0.02;
            _distanceY = 0.02;
            _maxModules = true;
            _areaBorder = 0.4;

            _elementLineProps = new LineProperties(0f, System.Drawing.Color.Black);
            _mountingLineProps = new LineProperties(0.18f, System.Drawing.Color.Brown);
            _mountingLineProps.PenStyle = PenStyle.Dash;
            _anchorLineProps = new LineProperties(0.18f, System.Drawing.Color.IndianRed);

            _mountingData = new RoofMountingData(true);
            // Runs before the result object is built, so the result starts from mounting data
            // whose system is already updated.
            _mountingData.UpdateSystem();
            _mountingResult = new RoofMountingResult(_mountingData);

            // The grid is allocated with the starting 5 x 3 counts. All cells are 0, which
            // GridFieldHasModule reads as "module present".
            _mountingGrid = new MountingGridFieldFlags[_countX, _countY];

            _elementFillProps = new HatchFillProperties(FillStyle.OnlyBorder, System.Drawing.Color.SlateBlue);
            _elementFillProps.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal;
            _elementFillProps.BackColor = System.Drawing.Color.DarkSlateBlue;

            _areaLineProps = new LineProperties(0.25f, System.Drawing.Color.Black);
            _areaFillProps = new HatchFillProperties();

            _holeLineProps = new LineProperties(0.25f, System.Drawing.Color.Black);
            _holeFillProps = new HatchFillProperties();

            _offset = new Vector2();
        }

        /// <summary>
        /// Copies the sub-objects that have readonly fields here. It then calls _copyValuesTo with
        /// asChild true, which copies only the scalar settings, offset, rafter indices and
        /// extension reference, and leaves these copies alone.
        /// </summary>
        protected BaseSolarPlantProperties(BaseSolarPlantProperties b) : base(b)
        {
            _elementLineProps = new LineProperties(b._elementLineProps);
            _mountingLineProps = new LineProperties(b._mountingLineProps);
            _anchorLineProps = new LineProperties(b._anchorLineProps);

            _mountingData = new RoofMountingData(b._mountingData);
            _mountingResult = new RoofMountingResult(b._mountingResult);
            // The copied result would otherwise stay bound to the source's mounting data, so it is
            // pointed at this instance's own copy.
            _mountingResult.AssignMountingData(_mountingData);
            // Clone on a rectangular array gives a new array of the same shape. The enum values in
            // it are copied, so later flag edits stay on this instance.
            _mountingGrid = (MountingGridFieldFlags[,])b._mountingGrid.Clone();

            _elementFillProps = new HatchFillProperties(b._elementFillProps);

            _areaLineProps = new LineProperties(b._areaLineProps);
            _areaFillProps = new HatchFillProperties(b._areaFillProps);
            _holeLineProps = new LineProperties(b._holeLineProps);
            _holeFillProps = new HatchFillProperties(b._holeFillProps);

            // Created empty so that _copyValuesTo can copy the source offset into it in place.
            _offset = new Vector2();

            b._copyValuesTo(this, true);
        }

        /// <summary>
        /// Keys up to mountingGrid exist in every stored version. Later keys are read only when
        /// DataVersion shows they were written. A newer field that is not read keeps its C#
        /// default, for example false for _maxModules or 0 for the rafter indices.
        /// </summary>
        protected BaseSolarPlantProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            _countX = info.GetInt32("CountX");
            _countY = info.GetInt32("CountY");
            _distanceX = info.GetDouble("DistanceX");
            _distanceY = info.GetDouble("DistanceY");

            _elementLineProps = (LineProperties)info.GetValue("ElementLineProps", typeof(LineProperties));
            _mountingLineProps = (LineProperties)info.GetValue("MountingLineProps", typeof(LineProperties));
            _anchorLineProps = (LineProperties)info.GetValue("AnchorLineProps", typeof(LineProperties));

            _mountingData = (RoofMountingData)info.GetValue("mountingData", typeof(RoofMountingData));
            // The result is not stored. It is rebuilt empty around the loaded mounting data and
            // filled again by ComputeMountingResult.
            _mountingResult = new RoofMountingResult(_mountingData);
            _mountingGrid = (MountingGridFieldFlags[,])info.GetValue("mountingGrid", typeof(MountingGridFieldFlags[,]));

            // Any failure inside this block is logged and not rethrown. The fields after the
            // failing read keep whatever value they had at that point, which can be null for a
            // sub-object.
            try
            {
                if (DataVersion >= 100)
                {
                    _areaBorder = info.GetDouble("AreaBorder");

                    try
                    {
                        // From version 108 the element fill is stored as HatchFillProperties.
                        // Older data holds a FillProperties whose values are copied into a new
                        // hatch fill.
                        if (DataVersion >= 108)
                        {
                            _elementFillProps = (HatchFillProperties)info.GetValue("ElementFillProps", typeof(HatchFillProperties));
                        }
                        else
                        {
                            var oldFillProps = (FillProperties)info.GetValue("ElementFillProps", typeof(FillProperties));
                            _elementFillProps = new HatchFillProperties();
                            oldFillProps.CopyValuesTo(_elementFillProps);
                        }
                    }
                    catch (Exception)
                    {
                        // A fill that cannot be read is replaced with a default one, so the rest
                        // of the block still runs.
                        _elementFillProps = new HatchFillProperties();
                    }

                    _areaLineProps = (LineProperties)info.GetValue("AreaLineProps", typeof(LineProperties));
                    _holeLineProps = (LineProperties)info.GetValue("HoleLineProps", typeof(LineProperties));
                    // Below version 110 the area and hole fills were saved as FillProperties and
                    // are wrapped in new HatchFillProperties. From 110 on they are read directly.
                    if (DataVersion < 110)
                    {
                        _holeFillProps = new HatchFillProperties((FillProperties)info.GetValue("HoleFillProps", typeof(FillProperties)));
                        _areaFillProps = new HatchFillProperties((FillProperties)info.GetValue("AreaFillProps", typeof(FillProperties)));
                    }
                    else
                    {
                        _holeFillProps = (HatchFillProperties)info.GetValue("HoleFillProps", typeof(HatchFillProperties));
                        _areaFillProps = (HatchFillProperties)info.GetValue("AreaFillProps", typeof(HatchFillProperties));
                    }
                }

                if (DataVersion >= 101)
                {
                    _maxModules = info.GetBoolean("MaxModules");
                }

                if (DataVersion >= 103)
                {
                    // An entry that is not a Vector2 gives null here through the as cast. Data
                    // older than 103 gets a zero offset.
                    _offset = info.GetValue("Offset", typeof(Vector2)) as Vector2;
                }
                else
                {
                    _offset = new Vector2();
                }

                if (DataVersion >= 104)
                {
                    _allowBuildingAtBorderArea = info.GetBoolean("AllowBuildingAtBorderArea");
                }

                if (DataVersion >= 105)
                {
                    // The enum is read as an Int32. GetObjectData adds the enum value itself, and
                    // the serializer converts it to an integer on reading.
                    _startEdge = (StartEdge)info.GetInt32("startEdge");
                }

                if (DataVersion >= 106)
                {
                    _firstRafterIndex = info.GetInt32("firstRafterIndex");
                    _lastRafterIndex = info.GetInt32("lastRafterIndex");
                }

                if (DataVersion >= 107)
                {
                    _fixOffset = info.GetBoolean("fixOffset");
                }
            }
            catch (Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        public override object Clone()
        {
            return new BaseSolarPlantProperties(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Set before the base call. Every key written below is one that the deserializing
            // constructor reads at version 110.
            DataVersion = CurrentVersion;
            base.GetObjectData(info, context);

            info.AddValue("CountX", _countX);
            info.AddValue("CountY", _countY);
            info.AddValue("DistanceX", _distanceX);
            info.AddValue("DistanceY", _distanceY);

            info.AddValue("ElementLineProps", _elementLineProps);
            info.AddValue("MountingLineProps", _mountingLineProps);
            info.AddValue("AnchorLineProps", _anchorLineProps);

            info.AddValue("mountingData", _mountingData);
            info.AddValue("mountingGrid", _mountingGrid);

            info.AddValue("AreaBorder", _areaBorder);
            info.AddValue("ElementFillProps", _elementFillProps);
            info.AddValue("AreaLineProps", _areaLineProps);
            info.AddValue("AreaFillProps", _areaFillProps);
            info.AddValue("HoleLineProps", _holeLineProps);
            info.AddValue("HoleFillProps", _holeFillProps);

            info.AddValue("MaxModules", _maxModules);

            info.AddValue("Offset", _offset);

            info.AddValue("AllowBuildingAtBorderArea", _allowBuildingAtBorderArea);

            info.AddValue("startEdge", _startEdge);

            // The public getters are written here. They return the same fields.
            info.AddValue("firstRafterIndex", FirstRafterIndex);

            info.AddValue("lastRafterIndex", LastRafterIndex);

            info.AddValue("fixOffset", _fixOffset);
        }

        /// <summary>
        /// A copy onto itself returns at once. Otherwise the base values are copied first and then
        /// this class's fields through _copyValuesTo with asChild false, which also copies the line
        /// and fill settings, mounting data, result and grid.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (destination == this)
            {
                return;
            }

            // A direct cast throws InvalidCastException for a foreign type, so the null check that
            // follows only catches cases the cast lets through.
            BaseSolarPlantProperties dest = (BaseSolarPlantProperties)destination;
            if (dest == null)
            {
                throw new BaseArgumentException("Parameter has not type 'BaseSolarPlantProperties'.", "destination");
            }

            base.CopyValuesTo(dest);
            _copyValuesTo(dest, false);
        }

        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();

            // Mounting data that was just deserialized has its system refreshed, as the
            // constructors do for new data.
            _mountingData.UpdateSystem();
        }
        #endregion

        #region Properties
        public int CountX
        {
            get
            {
                return _countX;
            }
            // Changing the count resizes _mountingGrid at once. The flags of cells present in both
            // sizes are kept, and new cells start at 0 (module present).
            set
            {
                _countX = value;
                _checkDimensions();
            }
        }

        public int CountY
        {
            get
            {
                return _countY;
            }
            // Same resize as CountX, on the second grid dimension.
            set
            {
                _countY = value;
                _checkDimensions();
            }
        }

        public double DistanceX
        {
            get
            {
                return _distanceX;
            }
            set
            {
                _distanceX = value;
            }
        }

        public double DistanceY
        {
            get
            {
                return _distanceY;
            }
            set
            {
                _distanceY = value;
            }
        }

        /// <summary>
        /// Returns and takes the live instance. ComputeGridAndAreas changes its x and y in place,
        /// so a caller holding the reference sees those changes.
        /// </summary>
        public Vector2 Offset
        {
            get
            {
                return _offset;
            }
            set
            {
                _offset = value;
            }
        }

        public bool AllowBuildingAtBorderArea
        {
            get
            {
                return _allowBuildingAtBorderArea;
            }
            set
            {
                _allowBuildingAtBorderArea = value;
            }
        }

        public double AreaBorder
        {
            get
            {
                return _areaBorder;
            }
            set
            {
                _areaBorder = value;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strElementLineProps", default(AssignablePropertyType))]
        public LineProperties ElementLineProps
        {
            get
            {
                return _elementLineProps;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMountingLineProps", default(AssignablePropertyType))]
        public LineProperties MountingLineProps
        {
            get
            {
                return _mountingLineProps;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strAnchorLineProps", default(AssignablePropertyType))]
        public LineProperties AnchorLineProps
        {
            get
            {
                return _anchorLineProps;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strElementFillProps", default(AssignablePropertyType))]
        public HatchFillProperties ElementFillProps
        {
            get
            {
                return _elementFillProps;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strSolarAreaLineProps", default(AssignablePropertyType))]
        public LineProperties AreaLineProps
        {
            get
            {
                return _areaLineProps;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strSolarAreaFillProps", default(AssignablePropertyType))]
        public HatchFillProperties AreaFillProps
        {
            get
            {
                return _areaFillProps;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strSolarHoleLineProps", default(AssignablePropertyType))]
        public LineProperties HoleLineProps
        {
            get
            {
                return _holeLineProps;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strSolarHoleFillProps", default(AssignablePropertyType))]
        public HatchFillProperties HoleFillProps
        {
            get
            {
                return _holeFillProps;
            }
        }

        public RoofMountingData MountingData
        {
            get
            {
                return _mountingData;
            }
            // Null is replaced by fresh default data, so _mountingData is never set to null here.
            // The result is relinked to the new data.
            set
            {
                _mountingData = value ?? new RoofMountingData(true);
                _mountingResult.SetParentRoofMountingData(_mountingData);
            }
        }

        public RoofMountingResult MountingResult
        {
            get
            {
                return _mountingResult;
            }
        }

        public Poly2List MountingAreas
        {
            get
            {
                return _mountingAreas;
            }
        }

        public Poly2List MountingHoles
        {
            get
            {
                return _mountingHoles;
            }
        }

        /// <summary>
        /// Returns the live array. Changes made through it affect GridFieldHasModule and the module
        /// count directly.
        /// </summary>
        public MountingGridFieldFlags[,] MountingGrid
        {
            get
            {
                return _mountingGrid;
            }
        }

        public IExtendedPlantProperties ExtendedPlantProperties
        {
            // The first resolution tries the parent BaseSolarPlant's ExtendedProps and then the
            // first entry of DialogDataObjects that implements the interface. Only a non-null
            // result is cached, so a null outcome is searched again on the next call.
            get
            {
                if (_extPlantProps == null)
                {
                    BaseSolarPlant solarPlant = Parent as BaseSolarPlant;
                    if (solarPlant != null)
                    {
                        _extPlantProps = solarPlant.ExtendedProps;
                    }

                    if (_extPlantProps == null && DialogDataObjects != null)
                    {
                        foreach (var dialogDatum in DialogDataObjects)
                        {
                            _extPlantProps = dialogDatum as IExtendedPlantProperties;
                            if (_extPlantProps != null)
                            {
                                break;
                            }
                        }
                    }
                }

                return _extPlantProps;
            }
            set
            {
                _extPlantProps = value;
            }
        }

        public bool MaxModules
        {
            get
            {
                return _maxModules;
            }
            set
            {
                _maxModules = value;
            }
        }

        public StartEdge StartEdge
        {
            get
            {
                return _startEdge;
            }
            set
            {
                _startEdge = value;
            }
        }

        public int FirstRafterIndex
        {
            get
            {
                return _firstRafterIndex;
            }
        }

        public int LastRafterIndex
        {
            get
            {
                return _lastRafterIndex;
            }
        }

        public bool FixOffset
        {
            get
            {
                return _fixOffset;
            }
            set
            {
                _fixOffset = value;
            }
        }
        #endregion

        /// <summary>
        /// Raises the adding event and then the added event with the same argument object. It
        /// always reports success.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
            FireAddingDialogPages(eventArgs);
            FireAddedDialogPages(eventArgs);

            return true;
        }

        /// <summary>
        /// Returns false without changes when no config category is given. The fallback values
        /// match the ones the parameterless constructor sets.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCat = eventArgs.ConfigCategory;
            if (configCat == null)
            {
                return false;
            }

            // These assignments bypass the CountX and CountY setters, so _mountingGrid is not
            // resized here. GridFieldHasModule and _checkDimensions both compare against the
            // array's own length.
            _countX = configCat.GetValue<int>("CountX", 5);
            _countY = configCat.GetValue<int>("CountY", 3);
            _distanceX = configCat.GetValue<double>("DistanceX", 0.02);
            _distanceY = configCat.GetValue<double>("DistanceY", 0.02);
            _areaBorder = configCat.GetValue<double>("AreaBorder", 0.4);

            _elementLineProps.ReadDefaults(eventArgs);

            _mountingLineProps.ReadDefaults(eventArgs);
            _anchorLineProps.ReadDefaults(eventArgs);

            _elementFillProps.ReadDefaults(eventArgs);

            _areaLineProps.ReadDefaults(eventArgs);
            _areaFillProps.ReadDefaults(eventArgs);
            _holeLineProps.ReadDefaults(eventArgs);
            _holeFillProps.ReadDefaults(eventArgs);

            _maxModules = configCat.GetValue<bool>("MaxModules", true);

            _allowBuildingAtBorderArea = configCat.GetValue<bool>("AllowBuildingAtBorderArea", false);

            return true;
        }

        /// <summary>
        /// Writes the same keys ReadDefaults reads, plus the mounting identifier. It returns
        /// whatever PersistChanges reports, or false when there is no config category.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCat = eventArgs.ConfigCategory;
            if (configCat == null)
            {
                return false;
            }

            configCat.SetValue("CountX", _countX);
            configCat.SetValue("CountY", _countY);
            configCat.SetValue("DistanceX", _distanceX);
            configCat.SetValue("DistanceY", _distanceY);
            configCat.SetValue("AreaBorder", _areaBorder);

            _elementLineProps.WriteDefaults(eventArgs);

            _mountingLineProps.WriteDefaults(eventArgs);
            _anchorLineProps.WriteDefaults(eventArgs);

            // An empty string is stored when there is no mounting data.
            configCat.SetValue("mountingIdentifier", _mountingData != null ? _mountingData.Identifier : string.Empty);

            _elementFillProps.WriteDefaults(eventArgs);

            _areaLineProps.WriteDefaults(eventArgs);
            _areaFillProps.WriteDefaults(eventArgs);
            _holeLineProps.WriteDefaults(eventArgs);
            _holeFillProps.WriteDefaults(eventArgs);

            configCat.SetValue("MaxModules", _maxModules);

            configCat.SetValue("AllowBuildingAtBorderArea", _allowBuildingAtBorderArea);

            return configCat.Configuration.PersistChanges();
        }

        /// <summary>
        /// Example: 5 columns of 1.0 m panels with a 0.02 m gap give 5 * 1.0 + 4 * 0.02 = 5.08 m.
        /// An ExtensionHori of 0.1 adds 0.2 m for both sides when withExtension is true.
        /// </summary>
        public double GetPlantWidth(BaseSolarPanelProperties panelProps, bool withExtension)
        {
            if (panelProps == null)
            {
                return 0;
            }

            double width = _countX * panelProps.Width + (_countX - 1) * _distanceX;
            if (withExtension && _mountingData != null)
            {
                width += 2 * _mountingData.ExtensionHori;
            }

            return width;
        }

        /// <summary>
        /// Same formula as the width on the y axis. For example, 3 rows of 1.7 m with 0.02 m gaps
        /// give 5.14 m, and ExtensionVert is added twice when withExtension is true.
        /// </summary>
        public double GetPlantHeight(BaseSolarPanelProperties panelProps, bool withExtension)
        {
            if (panelProps == null)
            {
                return 0;
            }

            double height = _countY * panelProps.Height + (_countY - 1) * _distanceY;
            if (withExtension && _mountingData != null)
            {
                height += 2 * _mountingData.ExtensionVert;
            }

            return height;
        }

        /// <summary>
        /// For each column, every module cell adds one panel height plus gap. It does not check
        /// that the cells are next to each other. The tallest column wins and one trailing gap is
        /// taken off. Indices run one past the grid, and GridFieldHasModule returns false there, so
        /// that pass adds nothing.
        /// </summary>
        public double GetRealPlantHeight(BaseSolarPanelProperties panelProps)
        {
            double height = 0;

            for (int indexX = 0; indexX <= _countX; ++indexX)
            {
                double heightTemp = 0;
                for (int indexY = 0; indexY <= _countY; ++indexY)
                {
                    if (GridFieldHasModule(indexX, indexY))
                    {
                        heightTemp += panelProps.Height + _distanceY;
                        if (height < heightTemp)
                        {
                            height = heightTemp;
                        }
                    }
                }
            }

            // Example: a column with 3 modules of height 1.7 m and a 0.02 m gap gives 3 * 1.72 -
            // 0.02 = 5.14. With no modules at all the result is -_distanceY.
            return height - _distanceY;
        }

        /// <summary>
        /// firstLeft ends as the smallest left edge among the first modules of each row. It stays
        /// double.MaxValue when no field has a module.
        /// </summary>
        public double GetRealPlantWidth(BaseSolarPanelProperties panelProps, out double firstLeft)
        {
            // The widest row is found the same way as the tallest column in GetRealPlantHeight.
            // Each module cell adds one panel width plus gap, and one gap is subtracted at the
            // end.
            double width = 0;
            firstLeft = double.MaxValue;

            for (int indexY = 0; indexY <= _countY; ++indexY)
            {
                bool first = false;
                double widthTemp = 0;
                for (int indexX = 0; indexX <= _countX; ++indexX)
                {
                    if (GridFieldHasModule(indexX, indexY))
                    {
                        // Only the first module in each row gives a left edge: its cell centre
                        // minus half a panel width. That is why first is set after the check.
                        if (!first)
                        {
                            double tempLeft = GetGridFieldCenter(panelProps, indexX, indexY).x - panelProps.Width / 2d;
                            if (tempLeft < firstLeft)
                            {
                                firstLeft = tempLeft;
                            }
                        }
                        first = true;

                        widthTemp += panelProps.Width + _distanceX;
                        if (width < widthTemp)
                        {
                            width = widthTemp;
                        }
                    }
                }
            }

            return width - _distanceX;
        }

        public double GetPlantDepth(BaseSolarPanelProperties panelProps)
        {
            if (panelProps == null || _mountingData == null)
            {
                return 0;
            }

            double depth = panelProps.Depth + _mountingData.MountingConstructionDepth;

            return depth;
        }

        /// <summary>
        /// Indices outside the array give false instead of throwing. The array's own bounds are
        /// used, not _countX and _countY.
        /// </summary>
        public bool GridFieldHasModule(int x, int y)
        {
            int dimX = _mountingGrid.GetLength(0);
            int dimY = _mountingGrid.GetLength(1);

            if (x < 0 || x >= dimX || y < 0 || y >= dimY)
            {
                return false;
            }

            // A cell with no flags at all holds a module. Any other value only counts as a module
            // while UserSetElement is among its set flags.
            return (_mountingGrid[x, y] == 0) || FlagSet.AnyFlagsSet(_mountingGrid[x, y], MountingGridFieldFlags.UserSetElement);
        }

        /// <summary>
        /// The grid is centred on the local origin and then shifted by _offset. Example: 5 columns,
        /// width 1.0, gap 0.02 and zero offset give plantWidth 5.08. Column 0 is then at -2.54 +
        /// 0.5 = -2.04 and column 4 at -2.54 + 4.5 + 0.08 = 2.04.
        /// </summary>
        public Vector2 GetGridFieldCenter(BaseSolarPanelProperties panelProps, int indexX, int indexY)
        {
            double plantWidth = GetPlantWidth(panelProps, false);
            double plantHeight = GetPlantHeight(panelProps, false);

            double width = panelProps.Width;
            double height = panelProps.Height;

            return new Vector2(-0.5 * plantWidth + width * (indexX + 0.5) + _distanceX * indexX + _offset.x,
                -0.5 * plantHeight + height * (indexY + 0.5) + _distanceY * indexY + _offset.y);
        }

        /// <summary>
        /// Both indices start at -1 and stay there on every false return.
        /// </summary>
        public bool GetGridFieldIndex(BaseSolarPanelProperties panelProps, double posX, double posY,
            out int indexX, out int indexY, bool useOffset = true)
        {
            indexX = -1;
            indexY = -1;

            double plantWidth = GetPlantWidth(panelProps, false);
            double plantHeight = GetPlantHeight(panelProps, false);

            // The quick bounds test removes the offset only when useOffset is true. The per-cell
            // bounds below always add _offset.
            Vector2 offset = useOffset ? new Vector2(_offset) : new Vector2();
            if (posX - offset.x < -0.5 * plantWidth || posX - offset.x > 0.5 * plantWidth ||
                posY - offset.y < -0.5 * plantHeight || posY - offset.y > 0.5 * plantHeight)
            {
                return false;
            }

            double width = panelProps.Width;
            double height = panelProps.Height;

            // Cell edges are inclusive. A point on the border shared by two cells goes to the
            // lower index because that cell is checked first. A point inside a gap between cells
            // matches none of them, and the method returns false.
            for (int x = 0; x < _countX; ++x)
            {
                double left = -0.5 * plantWidth + width * x + _distanceX * x + _offset.x;
                double right = -0.5 * plantWidth + width * (x + 1) + _distanceX * (x + 1) + _offset.x;
                if (posX < left || posX > right)
                {
                    continue;
                }

                for (int y = 0; y < _countY; ++y)
                {
                    double top = -0.5 * plantHeight + height * y + _distanceY * y + _offset.y;
                    double bottom = -0.5 * plantHeight + height * (y + 1) + _distanceY * (y + 1) + _offset.y;
                    if (posY < top || posY > bottom)
                    {
                        continue;
                    }

                    indexX = x;
                    indexY = y;

                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Counts only cells inside the current counts, using the same module rule as
        /// GridFieldHasModule.
        /// </summary>
        public int GetNumberOfModules()
        {
            int counter = 0;
            for (int x = 0; x < _countX; ++x)
            {
                for (int y = 0; y < _countY; ++y)
                {
                    if (GridFieldHasModule(x, y))
                    {
                        ++counter;
                    }
                }
            }
            return counter;
        }

        /// <summary>
        /// Sizes the grid to cover the area's bounding box in local coordinates. The counts are
        /// derived from the larger distance of the box from the origin on each axis, so the grid
        /// stays symmetric about the origin. Failures are logged and leave the counts as they were.
        /// </summary>
        public void ComputeNumberOfModules(BaseSolarPanelProperties panelProps,
           Poly3 plantArea, Matrix4 transformation)
        {
            if (panelProps == null || plantArea == null || transformation == null)
            {
                return;
            }

            try
            {
                Matrix4 modelTrafo = transformation.Inverse();

                Poly3 plantAreaLocal = new Poly3(plantArea);
                plantAreaLocal.Transform(modelTrafo);

                Poly2 plantAreaLocal2 = new Poly2(plantAreaLocal, AxisType.Z);
                BBox2 plantAreaBBox = plantAreaLocal2.GetBBox();

                double halfWidth = Util.Max(Util.Abs(plantAreaBBox.min.x), Util.Abs(plantAreaBBox.max.x));
                double halfHeight = Util.Max(Util.Abs(plantAreaBBox.min.y), Util.Abs(plantAreaBBox.max.y));

                double width = panelProps.Width;
                double height = panelProps.Height;

                // halfWidth / width is rounded up and doubled, so the count is always even.
                // Example: halfWidth 2.3 with 1.0 m panels rounds up to 3, which gives 6 columns.
                // Spacing is not included in this estimate.
                _countX = 2 * Util.RoundToInt(Util.RoundUp(halfWidth / width));
                _countY = 2 * Util.RoundToInt(Util.RoundUp(halfHeight / height));

                // The counts are assigned to the fields directly, so the grid is resized here.
                _checkDimensions();
            }
            catch (Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Sets the rafter range and _offset, then flags the cells and builds the mounting area and
        /// hole outlines. When initOnly is true it stops after the offset and grid resize. The
        /// whole computation runs in the plant's local frame, and exceptions are logged, not
        /// thrown.
        /// </summary>
        public void ComputeGridAndAreas(BaseSolarPanelProperties panelProps,
            Poly3 plantArea, Poly3List plantHoles, Matrix4 transformation, Line3List rafterAxes, bool initOnly = false)
        {
            if (panelProps == null || plantArea == null || plantHoles == null || transformation == null)
            {
                return;
            }

            try
            {
                Matrix4 modelTrafo = transformation.Inverse();

                Poly3 plantAreaLocal = new Poly3(plantArea);
                plantAreaLocal.Transform(modelTrafo);

                Poly2 plantAreaLocal2 = new Poly2(plantAreaLocal, AxisType.Z);

                Poly3List plantHolesLocal = plantHoles.Copy();
                plantHolesLocal.Transform(modelTrafo);

                // The copy is left in world coordinates when rafterAxes is empty. It is then
                // unused, because every later use checks its count first.
                Line3List rafterAxesLocal = rafterAxes.Copy();

                // The smallest local x of the area is the reference for the left edge in all
                // rafter and offset calculations below.
                double localMinX = plantAreaLocal2.GetPointMin(AxisType.X).x;
                double optOffsetY = 0;
                double diffExtHori = 0;

                // With no rafter axes the rafter indices are left alone and the offset is worked
                // out from the area alone.
                if (rafterAxes.Count > 0)
                {
                    rafterAxesLocal.Transform(modelTrafo);
                    double axesStart = rafterAxesLocal[0].p1.x;

                    if (_lastRafterIndex == 0)
                    {
                        _lastRafterIndex = rafterAxes.Count - 1;
                    }

                    // This runs along the lowest y of the area, from its smallest to its largest
                    // x, and its ends mark the left and right limits used to filter rafter axes.
                    Line2 plantAreaEdge = new Line2(localMinX, plantAreaLocal2.GetPointMin(AxisType.Y).y,
                        plantAreaLocal2.GetPointMax(AxisType.X).x, plantAreaLocal2.GetPointMin(AxisType.Y).y);

                    // diffExtHori comes from the extension properties for a module centred half a
                    // panel width in from the left edge. It is 0 when no extension properties are
                    // cached.
                    diffExtHori = _extPlantProps != null ? _extPlantProps.CalculatePanelOffsetX(transformation, plantAreaEdge.p1.x + panelProps.Width/2d, panelProps.Width, true) : 0;
                    // The offset is reset here so that the sums below start from zero. With
                    // _fixOffset set, the stored offset is kept and later only shifted.
                    if (!_fixOffset)
                    {
                        _offset.x = 0;
                        _offset.y = 0;
                    }

                    BaseSolarPlant solarPlant = Parent as BaseSolarPlant;
                    if (!_allowBuildingAtBorderArea && solarPlant != null)
                    {
                        // Rafter filtering needs the roof's list of sections. Without a parent
                        // roof the indices are not recounted, and the stored values are used for
                        // the removal below.
                        if (solarPlant.ParentRoofCrease != null && solarPlant.ParentRoofCrease.ParentRoof != null)
                        {
                            _firstRafterIndex = 0;
                            _lastRafterIndex = rafterAxes.Count - 1;

                            int secIndex = solarPlant.ParentRoofCrease.ParentRoof.RoofProps.RoofSections.IndexOf(solarPlant.ParentRoofCrease.ParentSection);

                            // Neighbouring sections wrap around the section list. The left
                            // neighbour of section 0 is the last section, and the right neighbour
                            // of the last section is section 0.
                            int secLeft = secIndex > 0 ? secIndex - 1 : solarPlant.ParentRoofCrease.ParentRoof.RoofProps.RoofSections.Count - 1;
                            int secRight = secIndex >= solarPlant.ParentRoofCrease.ParentRoof.RoofProps.RoofSections.Count - 1 ? 0 : secIndex + 1;

                            double modW = localMinX - diffExtHori;
                            // On the gable-end sides the edge limits are moved by the roof
                            // overhang minus _areaBorder, changing which rafter axes count as
                            // inside.
                            if (solarPlant.ParentRoofCrease.ParentRoof.RoofProps.RoofSections[secLeft].Type == RoofSectionType.GableEnd)
                            {
                                plantAreaEdge.p1.x += -_areaBorder + solarPlant.ParentRoofCrease.Overhang;
                            }
                            if (solarPlant.ParentRoofCrease.ParentRoof.RoofProps.RoofSections[secRight].Type == RoofSectionType.GableEnd)
                            {
                                plantAreaEdge.p2.x += _areaBorder - solarPlant.ParentRoofCrease.Overhang;
                            }

                            // Each axis left of the left limit, or left of modW when there is no
                            // horizontal profile, moves the first index up by one. Each such axis
                            // also lowers the last index, because the last index is used after the
                            // leading axes are removed. Axes right of the right limit lower only
                            // the last index.
                            for (int i = 0; i < rafterAxesLocal.Count; ++i)
                            {
                                Line3 ax = rafterAxesLocal[i];
                                if (ax.p1.x < plantAreaEdge.p1.x)
                                {
                                    ++_firstRafterIndex;
                                    _lastRafterIndex = LastRafterIndex - 1;
                                }
                                else if (_mountingData.ProfileH == null && ax.p1.x < modW)
                                {
                                    ++_firstRafterIndex;
                                    _lastRafterIndex = LastRafterIndex - 1;
                                    _offset.x = diffExtHori;
                                }
                                else if (ax.p1.x > plantAreaEdge.p2.x)
                                {
                                    _lastRafterIndex = LastRafterIndex - 1;
                                }
                            }

                            // An extra x shift is worked out only when the first kept axis lies
                            // right of the area's left edge, differs from axis 0 and the plant
                            // fills the area with as many modules as fit. It is the distance from
                            // the area's left edge to that axis minus the largest horizontal
                            // extension.
                            if (rafterAxesLocal.Count > _firstRafterIndex && localMinX < rafterAxesLocal[_firstRafterIndex].p1.x && Util.Abs(axesStart - rafterAxesLocal[_firstRafterIndex].p1.x) > 0.00001 && solarPlant.PlantProps.MaxModules)
                            {
                                double bla = rafterAxesLocal[_firstRafterIndex].p1.x - solarPlant.PlantProps.MountingData.MaxExtensionHori;
                                optOffsetY = Math.Abs(localMinX - bla);
                            }
                        }

                        // The leading axes are removed first. After that, _lastRafterIndex points
                        // into the shortened list, and everything after it is removed.
                        rafterAxesLocal.RemoveRange(0, _firstRafterIndex);
                        rafterAxesLocal.RemoveRange(_lastRafterIndex + 1, rafterAxesLocal.Count - 1 - LastRafterIndex);
                    }
                }

                // This is the full bounding box of the area. It is replaced by the grid's own size
                // before the outlines are built.
                double areaWidth = plantAreaLocal2.GetBBox().Width;
                double areaHeight = plantAreaLocal2.GetBBox().Height;

                if (!_fixOffset)
                {
                    if (_maxModules)
                    {
                        // w grows by one module pitch while one more pitch still fits in half the
                        // area width, and it is at least one pitch. Example: an area 5.3 m wide
                        // with 1.0 m panels and 0.02 m gaps gives w = 2.04. The x offset then
                        // changes by -(2.65 - 2.04) = -0.61 plus the extra rafter shift.
                        double w = panelProps.Width + _distanceX;
                        while (areaWidth / 2 >= w + panelProps.Width + _distanceX)
                        {
                            w += panelProps.Width + _distanceX;
                        }
                        _offset.x += -(areaWidth / 2 - w) + optOffsetY;

                        double h = panelProps.Height + _distanceY;
                        while (areaHeight / 2 >= h + panelProps.Height + _distanceY)
                        {
                            h += panelProps.Height + _distanceY;
                        }
                        // Same fitting on the y axis. The remainder of half the area height after
                        // whole pitches becomes the y offset.
                        _offset.y = areaHeight / 2 - h;

                        double rafterDiff = plantAreaLocal2.GetPointMax(AxisType.Y).y - plantAreaLocal2.GetPointMin(AxisType.Y).y;
                        // rafterDiff is maxY - minY, so this subtraction adds (maxY + minY) / 2
                        // plus 0.00001. The grid moves to the vertical middle of the area plus
                        // that small amount.
                        _offset.y -= rafterDiff / 2 - plantAreaLocal2.GetPointMax(AxisType.Y).y - 0.00001;

                        // When the extension properties ask for optimised laying, the start edge
                        // is forced to UpperLeft before the rafter correction and sign flips
                        // below.
                        if (_extPlantProps != null && _extPlantProps.CalculateOptLaying)
                        {
                            _startEdge = StartEdge.UpperLeft;
                        }

                        if (rafterAxesLocal.Count > 0)
                        {
                            // Left start edges compare the first kept rafter with the area's left
                            // edge, and right start edges compare the last kept rafter with the
                            // right edge. Only the part of the gap beyond MaxExtensionHori moves
                            // the grid.
                            if (_startEdge == StartEdge.LowerLeft || _startEdge == StartEdge.UpperLeft)
                            {
                                double diff = rafterAxesLocal[0].p1.x - localMinX;
                                if (diff > _mountingData.MaxExtensionHori)
                                {
                                    _offset.x += diff - _mountingData.MaxExtensionHori;
                                }
                            }
                            else
                            {
                                double diff = plantAreaLocal2.GetPointMax(AxisType.X).x - rafterAxesLocal[rafterAxesLocal.Count - 1].p1.x;
                                if (diff > _mountingData.MaxExtensionHori)
                                {
                                    _offset.x -= diff - _mountingData.MaxExtensionHori;
                                }
                            }
                        }

                        // The offset above is worked out for an upper-left start. Right start
                        // edges mirror it in x, and lower start edges mirror it in y.
                        if (_startEdge == StartEdge.LowerRight || _startEdge == StartEdge.UpperRight)
                        {
                            _offset.x *= -1;
                        }
                        if (_startEdge == StartEdge.LowerLeft || _startEdge == StartEdge.LowerRight)
                        {
                            _offset.y *= -1;
                        }
                    }
                    else
                    {
                        // Without filling to maximum modules, the offset follows the cursor offset
                        // from the extension properties. Without those properties it stays as
                        // reset or fixed above.
                        if (_extPlantProps != null && _extPlantProps.CursorOffset != null)
                        {
                            _offset.x = -diffExtHori;
                            _offset.y = -_extPlantProps.CursorOffset.y;
                        }
                    }
                }

                // From here on areaWidth and areaHeight hold the grid's size without extensions,
                // which is the size of the mounting rectangle.
                areaWidth = GetPlantWidth(panelProps, false);
                areaHeight = GetPlantHeight(panelProps, false);

                // Keeps _mountingGrid matching the counts before CalculateModules indexes it with
                // _countX and _countY.
                _checkDimensions();

                if (initOnly)
                {
                    return;
                }

                Poly2List elementHoles;
                // The hole polygons are converted to 2D only at this point, since only module
                // flagging needs them.
                CalculateModules(panelProps, plantAreaLocal2, new Poly2List(plantHolesLocal), out elementHoles);

                if (_extPlantProps != null)
                {
                    // The extension properties may change the grid after CalculateModules, so
                    // their edits are not overwritten by this pass.
                    _extPlantProps.EditMountingGridAllocation(_mountingGrid);
                }

                // A single rectangle the size of the grid serves as the only mounting area. Its
                // placement comes from Poly2.CreateShapeRectangular, and _offset is not applied to
                // it here.
                Poly2 rect2 = Poly2.CreateShapeRectangular(areaWidth, areaHeight);

                // Holes are only set when excluded fields exist. Otherwise _mountingHoles is
                // cleared.
                if (elementHoles != null && elementHoles.Count > 0)
                {
                    _mountingAreas = new Poly2List(1) { rect2 };
                    _mountingHoles = new Poly2List(elementHoles);
                }
                else
                {
                    _mountingAreas = new Poly2List(1);
                    _mountingAreas.Add(rect2);
                    _mountingHoles = null;
                }
            }
            catch (Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Places every cell as a panel-sized rectangle, using the same centre formula as
        /// GetGridFieldCenter. The cell's bit with value 1 is cleared when the rectangle is part of
        /// the surface and set otherwise. Excluded cells can also add an outline to elementHoles,
        /// which stays null when none do.
        /// </summary>
        public void CalculateModules(BaseSolarPanelProperties panelProps, Poly2 creaseSurface2, Poly2List creaseHoles2, out Poly2List elementHoles)
        {
            elementHoles = null;

            double plantWidth = GetPlantWidth(panelProps, false);
            double plantHeight = GetPlantHeight(panelProps, false);

            Vector2 tempVector2 = new Vector2();
            Poly2 polyElementTemplate = Poly2.CreateShapeRectangular(panelProps.Width, panelProps.Height);

            // One distance per rectangle edge, alternating the y gap and the x gap, passed to
            // MoveEdgesParallelEx for the outline of an excluded cell.
            double[] distTab = new double[] { _distanceY, _distanceX, _distanceY, _distanceX };
            for (int x = 0; x < _countX; ++x)
            {
                for (int y = 0; y < _countY; ++y)
                {
                    Poly2 compatedElement = (Poly2)polyElementTemplate.Clone();

                    tempVector2.x = -0.5 * plantWidth + panelProps.Width * (x + 0.5) + _distanceX * x + _offset.x; 
                    tempVector2.y = -0.5 * plantHeight + panelProps.Height * (y + 0.5) + _distanceY * y + _offset.y;
                    compatedElement.Translate(tempVector2);

                    // A cell counts only when it lies inside the surface and does not intersect
                    // its border.
                    bool partOfCrease = compatedElement.IsInside(creaseSurface2, true, true) && !compatedElement.IsIntersecting(creaseSurface2);
                    if (partOfCrease)
                    {
                        foreach (var poly2 in creaseHoles2)
                        {
                            // Touching a hole in any way excludes the cell: it lies inside the
                            // hole, crosses it, or the hole lies inside it.
                            if (compatedElement.IsInside(poly2) || compatedElement.IsIntersecting(poly2) || poly2.IsInside(compatedElement))
                            {
                                partOfCrease = false;
                                break;
                            }
                        }
                    }

                    // Only the bit with value 1 changes. Other flags, such as UserSetElement, are
                    // kept, so a user-set cell still counts as a module in GridFieldHasModule.
                    int flag = (int)_mountingGrid[x, y];
                    if (partOfCrease)
                    {
                        FlagSet.RemoveFlag(ref flag, 1);
                    }
                    else
                    {
                        FlagSet.SetFlag(ref flag, 1);
                    }
                    _mountingGrid[x, y] = (MountingGridFieldFlags)flag;

                    // The outline of an excluded cell is added only when MoveEdgesParallelEx
                    // returns true. The grid flag is set either way.
                    if (!partOfCrease && compatedElement.MoveEdgesParallelEx(distTab))
                    {
                        if (elementHoles == null)
                        {
                            elementHoles = new Poly2List();
                        }
                        elementHoles.Add(compatedElement);
                    }
                }
            }
        }

        /// <summary>
        /// Clears the result first, so an early return leaves it empty. The rafter axes are moved
        /// into local coordinates. Each mounting area then runs through vertical axes, horizontal
        /// axes, anchors, module clamps and rail clamps in that order, and real values are computed
        /// once after all areas.
        /// </summary>
        public void ComputeMountingResult(
            BaseSolarPanelProperties panelProps, Line3List rafterAxes, double parentDepthOffset, Matrix4 transformation)
        {
            if (panelProps == null || rafterAxes == null || transformation == null)
            {
                return;
            }

            try
            {
                Matrix4 modelTrafo = transformation.Inverse();

                _mountingResult.Clear();
                // The result stays empty when the mounting data has no mounting construction.
                if (!_mountingData.HasMountingConstruction)
                {
                    return;
                }

                // Mounting areas exist only after ComputeGridAndAreas has run without initOnly.
                if (_mountingAreas == null)
                {
                    return;
                }

                Line3List rafterAxesLocal = rafterAxes.Copy();
                rafterAxesLocal.Transform(modelTrafo);

                foreach (Poly2 area in _mountingAreas)
                {
                    // The bounding box is put into Tag before the axis and anchor passes run on
                    // this area.
                    area.Tag = area.GetBBox();

                    _mountingResult.ComputeVerticalAxes(area, this, panelProps, rafterAxesLocal);
                    _mountingResult.ComputeHorizontalAxes(area, this, panelProps);
                    _mountingResult.ComputeAnchorPositions(area, this, panelProps, rafterAxesLocal, parentDepthOffset);
                    _mountingResult.ComputeModuleClampPositions(this, panelProps);
                    _mountingResult.ComputeRailClampPositions(this, panelProps);
                }
                _mountingResult.ComputeRealValues();
            }
            catch (Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// With asChild false the existing line, fill, mounting and result objects of dest are
        /// updated in place, since most of them are readonly. The grid is copied as well. With
        /// asChild true, as in the copy constructor, only the scalar settings, offset, extension
        /// reference and rafter indices are copied.
        /// </summary>
        private void _copyValuesTo(BaseSolarPlantProperties dest, bool asChild)
        {
            if (!asChild)
            {
                dest._elementLineProps.CopyValuesFrom(_elementLineProps);

                dest._mountingLineProps.CopyValuesFrom(_mountingLineProps);
                dest._anchorLineProps.CopyValuesFrom(_anchorLineProps);

                // Mounting data with the same identifier is updated in place. Otherwise dest gets
                // its own new copy, and dest's result is then relinked to it.
                if (dest.MountingData.Identifier.Equals(_mountingData.Identifier))
                {
                    dest._mountingData.CopyValuesFrom(_mountingData);
                }
                else
                {
                    dest._mountingData = new RoofMountingData(_mountingData);
                }
                dest._mountingResult.CopyValuesFrom(_mountingResult);
                dest._mountingResult.AssignMountingData(dest._mountingData);

                dest._elementFillProps.CopyValuesFrom(_elementFillProps);

                dest._areaLineProps.CopyValuesFrom(_areaLineProps);
                dest._areaFillProps.CopyValuesFrom(_areaFillProps);
                dest._holeLineProps.CopyValuesFrom(_holeLineProps);
                dest._holeFillProps.CopyValuesFrom(_holeFillProps);
            }

            // The counts are assigned directly without _checkDimensions. The grid step at the end
            // matches dest's grid to the source array when asChild is false.
            dest.objectName = objectName;

            dest._countX = _countX;
            dest._countY = _countY;
            dest._distanceX = _distanceX;
            dest._distanceY = _distanceY;
            // Copies the values into dest's existing Vector2, so the two instances never share one
            // offset object.
            _offset.CopyValuesTo(dest._offset);
            dest._areaBorder = _areaBorder;

            dest._maxModules = _maxModules;
            dest._startEdge = _startEdge;

            // The extension properties are shared by reference, not copied.
            dest._extPlantProps = _extPlantProps;

            dest._allowBuildingAtBorderArea = _allowBuildingAtBorderArea;

            // Runs in both modes, so dest's mounting system is refreshed after every copy.
            dest._mountingData.UpdateSystem();

            dest._firstRafterIndex = FirstRafterIndex;
            dest._lastRafterIndex = LastRafterIndex;

            dest._fixOffset = _fixOffset;

            if (!asChild)
            {
                // When the sizes differ, dest gets a clone of the source array. Otherwise the
                // cells are overwritten in place, keeping dest's array object.
                if (dest._mountingGrid == null || _countX != dest._mountingGrid.GetLength(0) || _countY != dest._mountingGrid.GetLength(1))
                {
                    dest._mountingGrid = (MountingGridFieldFlags[,])_mountingGrid.Clone();
                }
                else
                {
                    for (int x = 0; x < _countX; ++x)
                    {
                        for (int y = 0; y < _countY; ++y)
                        {
                            dest._mountingGrid[x, y] = _mountingGrid[x, y];
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Does nothing when the array already matches the counts. Otherwise it builds a new array
        /// of the new size and copies the cells present in both. Example: growing from 5 x 3 to 6 x
        /// 3 keeps columns 0 to 4, and column 5 starts at 0, which means "module present".
        /// </summary>
        private void _checkDimensions()
        {
            int mountingDimX = _mountingGrid.GetLength(0);
            int mountingDimY = _mountingGrid.GetLength(1);

            if (mountingDimX == _countX && mountingDimY == _countY)
            {
                return;
            }

            MountingGridFieldFlags[,] newGrid =
                new MountingGridFieldFlags[_countX, _countY];

            for (int x = 0; x < mountingDimX; ++x)
            {
                // Shrinking stops copying at the new limit, so the flags of removed columns are
                // dropped.
                if (x >= _countX)
                {
                    break;
                }

                for (int y = 0; y < mountingDimY; ++y)
                {
                    if (y >= _countY)
                    {
                        break;
                    }

                    newGrid[x, y] = _mountingGrid[x, y];
                }
            }

            _mountingGrid = newGrid;
        }

        /// <summary>
        /// Flags cells the same way as CalculateModules, but without _offset, without the
        /// surface-border exception in the inside test, and without checking whether a hole lies
        /// inside the cell. No hole outlines are collected.
        /// </summary>
        private void _determinePanelsBySolarPlantArea(
            BaseSolarPanelProperties panelProps, Poly3 plantArea, Poly3List plantHoles, Matrix4 transformation)
        {
            if (panelProps == null || plantArea == null || plantHoles == null || transformation == null)
            {
                return;
            }

            // localize plant area and plant holes by inverse model transformation:
            Matrix4 modelTrafo = transformation.Inverse();

            Poly3 plantAreaLocal = new Poly3(plantArea);
            plantAreaLocal.Transform(modelTrafo);

            Poly2 plantAreaLocal2 = new Poly2(plantAreaLocal, AxisType.Z);

            Poly3List plantHolesLocal = plantHoles.Copy();
            plantHolesLocal.Transform(modelTrafo);

            Poly2List plantHolesLocal2 = new Poly2List(plantHolesLocal);

            double plantWidth = GetPlantWidth(panelProps, false);
            double plantHeight = GetPlantHeight(panelProps, false);

            double width = panelProps.Width;
            double height = panelProps.Height;

            Poly2 polyElementTemplate = Poly2.CreateShapeRectangular(width, height);

            Vector2 tempVector2 = new Vector2();
            for (int x = 0; x < _countX; ++x)
            {
                for (int y = 0; y < _countY; ++y)
                {
                    tempVector2.x = -0.5 * plantWidth + width * (x + 0.5) + _distanceX * x;
                    tempVector2.y = -0.5 * plantHeight + height * (y + 0.5) + _distanceY * y;

                    Poly2 compatedElement = (Poly2)polyElementTemplate.Clone();
                    compatedElement.Translate(tempVector2);

                    bool partOfArea = true;
                    // A cell is dropped when it is not inside the area or when it crosses the
                    // area's border.
                    if (!compatedElement.IsInside(plantAreaLocal2) || compatedElement.IsIntersecting(plantAreaLocal2))
                    {
                        partOfArea = false;
                    }

                    if (partOfArea)
                    {
                        foreach (var poly2 in plantHolesLocal2)
                        {
                            if (compatedElement.IsInside(poly2) || compatedElement.IsIntersecting(poly2))
                            {
                                partOfArea = false;
                                break;
                            }
                        }
                    }

                    // Only the bit with value 1 changes here too. It is cleared for cells inside
                    // the area and set for the rest.
                    int flag = (int)_mountingGrid[x, y];
                    if (partOfArea)
                    {
                        FlagSet.RemoveFlag(ref flag, 1);
                    }
                    else
                    {
                        FlagSet.SetFlag(ref flag, 1);
                    }
                    _mountingGrid[x, y] = (MountingGridFieldFlags)flag;
                }
            }
        }
    }
}
