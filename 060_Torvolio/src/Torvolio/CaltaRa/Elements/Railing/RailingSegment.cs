/*
 * Builds and maintains one railing segment along a path, made of a handrail, a pole and a list of
 * fillings whose dimensions come from a width/depth/height vector. The constructor calls
 * CreateContent, which either builds default parts or copies them from the template segment in the
 * parent properties, then works out pole placement flags and shrinks the filling to leave room for
 * poles, the handrail and any terrain slope. Later changes reach the parts through the Height
 * setter and UpdateLength. Copying deep-copies every part, and serialization writes them under
 * fixed keys. LoadStabs turns grids that use object profiles into scene nodes placed along the
 * segment line.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.Railing
{
    /// <summary>
    /// The Railing class provides a user-definable model of a railing consisting of a
    /// pole which supports a handrail. Between the pole and the handrail, regular bars or grids
    /// are positioned.
    /// </summary>
    [Serializable()]
    public class RailingSegment : PathSegment
    {
        /// <summary>
        /// Pole at this segment; stays null when fillings are off and a template segment exists,
        /// because CreateContent only creates it inside the fillings branch.
        /// </summary>
        RailingPole _pole;

        Handrail _railing;

        //Fillings between two Bars
        List<RailingFilling> _fillings = new List<RailingFilling>();

        //List for the bars
        List<RailingBar> _regularbarregularbar = new List<RailingBar>();

        /// <summary>
        /// Bit flags, one per component, so several components can be combined in one value.
        /// </summary>
        [Flags]
        private enum SegmentComponents
        {
            Handrail = 0x01,
            Filling = 0x02,
            Pole = 0x04,
        }

        /// <summary>
        /// Width in x, depth in y, height in z. It starts at 0.8/0.1/0.8 and is overwritten in
        /// place by CreateContent, and directly by the deserializing constructor.
        /// </summary>
        readonly Vector3 _size = new Vector3(0.8, 0.1, 0.8);

        readonly LineProperties _tempLine = new LineProperties();

        #region Defaults
        public static readonly double DefaultWidth = 1;
        public static readonly double DefaultBarWidth = 0.015;
        public static readonly double DefaultBarHeight = 0.015;
        public static readonly double DefaultFrameWidth = 0.025;
        public static readonly double DefaultFrameHeight = 0.025;
        public static readonly double DefaultHandrailWidth = 0.06;
        public static readonly double DefaultHandrailHeight = 0.06;
        public static readonly double DefaultPoleWidth = 0.06;
        public static readonly double DefaultPoleHeight = 0.025;
        #endregion

        #region Constructors

        /// <summary>
        /// The base receives the segment line and its length; the parts are built afterwards, so
        /// CreateContent can read SegmentLine, FlattenLine and IsLastSegment from the base.
        /// </summary>
        public RailingSegment(Vector3 size, Line3 segmentLine, int index, int pathIndex, BaseRailingProperties parentProps, SegmentPosition segPos) : base(segmentLine, segmentLine.Length, index, pathIndex)
        {
            CreateContent(size, parentProps, segPos,index, pathIndex);
            // Depth reads _size.y, which CreateContent may have enlarged to fit the handrail, pole
            // or filling.
            size.y = Depth;
        }

        public virtual void CreateContent(Vector3 size, BaseRailingProperties parentProps, SegmentPosition segPos, int index, int pathIndex)
        {
            // These flags must be set before anything else, because both the pole option logic and
            // the filling width reductions below depend on them.
            IsLastSegment = segPos == SegmentPosition.LastInPath;
            LastInRow = segPos == SegmentPosition.LastInRow;

            _size.CopyValuesFrom(size);
            // Without a template segment, every part is built from scratch and the template branch
            // is skipped entirely.
            if (parentProps.DefaultSegment == null)
            {
                CreateDefaultContent(parentProps);
                return;
            }

            double handrailOffset = 0;
            // The template handrail is copied into an existing handrail if there is one, otherwise
            // cloned; without a template handrail, a new one is sized from _size.
            if (parentProps.DefaultSegment._railing != null)
            {
                if (_railing != null)
                    _railing.CopyValuesFrom(parentProps.DefaultSegment._railing);
                else
                    _railing = new Handrail(parentProps.DefaultSegment._railing);
            }
            else
                _railing = new Handrail(_size);

            // The handrail takes Height when it has a connector, otherwise its profile height
            // Size.z, and nothing when the railing has no handrail. For example, with size.z = 1.0
            // and a handrail height of 0.06, the handrail sits at z = 0.94.
            handrailOffset = parentProps.WithHandrail ? (_railing.WithConnector ? _railing.Height : _railing.Size.z) : 0;
            _railing.Position.z = size.z - handrailOffset;
            // When fillings are disabled the list stays empty, so Filling returns null afterwards.
            _fillings.Clear();

            if (parentProps.WithFillings)
            {
                double addedHeight = size.z;
                double eleOffset = 0;
                // On terrain-following planar paths the filling loses the height difference of the
                // segment ends, and OffsetBottom later raises it by that amount. For example, with
                // end heights 0.2 and 0.5, eleOffset is 0.3.
                if (parentProps.PlaneType == PathPlaneType.FollowTerrainTopPlanar)
                {
                    eleOffset = Util.Abs(SegmentLine.p1.z - SegmentLine.p2.z);
                    addedHeight -= Util.Abs(eleOffset);
                }
                Vector3 filllingSize = new Vector3(size);
                filllingSize.z -= (handrailOffset + eleOffset);

                // Poles at all give a start pole by default; the checks below adjust this only for
                // the first and last segments of the whole railing.
                PolePlaceOptions poleOption = (PolePlaceOptions)(parentProps.PoleOptions.HasFlag(PoleSettings.WithPoles) ? PolePlaceOptions.Start : PolePlaceOptions.None);

                // For the very first segment of the first path, the start flag is removed by
                // subtracting 2 when poles are not wanted at the beginning.
                if (poleOption.HasFlag(PolePlaceOptions.Start) && index == 0 && pathIndex == 0 && !parentProps.PoleOptions.HasFlag(PoleSettings.AtBeginning))
                    poleOption -= 2;

                // The reverse case: a pole requested at the beginning is forced on the first
                // segment even when regular poles are off, and this replaces any other flags.
                if (index == 0 && pathIndex == 0 && !poleOption.HasFlag(PolePlaceOptions.Start) && parentProps.PoleOptions.HasFlag(PoleSettings.AtBeginning))
                    poleOption = PolePlaceOptions.Start;

                // The end pole is added only on the last segment of the last path, and only when
                // poles at the end are requested.
                if ((IsLastSegment && pathIndex == parentProps.Path.Count - 1 && !poleOption.HasFlag(PolePlaceOptions.End)
                    && parentProps.PoleOptions.HasFlag(PoleSettings.AtEnd)))
                {
                    poleOption |= PolePlaceOptions.End;
                }

                // On a last segment the end flag is removed by subtracting 4 when AtEnd is not
                // requested.
                if (poleOption.HasFlag(PolePlaceOptions.End) && IsLastSegment && !parentProps.PoleOptions.HasFlag(PoleSettings.AtEnd))
                    poleOption -= 4;

                //Initial Pole creation
                if (parentProps.DefaultSegment._pole == null)
                    _pole = new RailingPole(size.z - handrailOffset);
                else
                {
                    // The template pole is cloned, but its height is always recomputed from this
                    // segment's height minus the handrail offset.
                    _pole = new RailingPole(parentProps.DefaultSegment._pole);
                    _pole.Size.z = size.z - handrailOffset;
                }

                // Initial filling creation
                double defaultPoleOffset = parentProps.SegmentLength - FlattenLine.Length;

                // A start pole takes its full width off the filling.
                if (poleOption.HasFlag(PolePlaceOptions.Start))
                    filllingSize.x -= _pole.Width;

                // With end poles, the last segment loses a full pole width plus two base offsets,
                // and a last-in-row segment loses half a width plus one offset. For example, with
                // width 0.06 and offset 0.01, these are 0.08 and 0.04.
                if (parentProps.PoleOptions.HasFlag(PoleSettings.AtEnd))
                {
                    if (IsLastSegment)
                        filllingSize.x -= _pole.Width + 2 * _pole.BaseOffset;
                    else if (LastInRow)
                        filllingSize.x -= _pole.Width / 2 + _pole.BaseOffset;
                }
                // The last argument is 0 for user-changed segments; otherwise it is the filling
                // width minus defaultPoleOffset, the gap between the configured segment length and
                // the flattened line length.
                RailingFilling newFilling = new RailingFilling(filllingSize, poleOption, UserChanged ? 0 : filllingSize.x - defaultPoleOffset);
                // Template filling values are copied first, then the sizes and bottom offset are
                // overwritten so the copy keeps this segment's dimensions, and the grid is rebuilt
                // to match.
                if (parentProps.DefaultSegment.Filling != null)
                {
                    parentProps.DefaultSegment._fillings[0]?.CopyValuesTo(newFilling);
                    newFilling.OffsetBottom = eleOffset;
                    newFilling.Size.x = filllingSize.x;
                    newFilling.SolidFilling.Size.x = filllingSize.x;
                    newFilling.SolidFilling.Size.z = filllingSize.z;
                    newFilling.Size.z = filllingSize.z;
                    newFilling.CreateOrUpdateGrid();
                }
                _fillings.Add(newFilling);

            }

        }

        /// <summary>
        /// Copy-Constructor
        /// </summary>
        public RailingSegment(RailingSegment source) : base(source)
        {
            // Dispatches through the public override, which runs the base copy and then the
            // RailingSegment part copy.
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Deserializing constructor.
        /// </summary>
        public RailingSegment(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // Entries are matched by name and unknown names are ignored, so any missing key leaves
            // the field at its initializer value.
            var infoEnum = info.GetEnumerator();
            while (infoEnum.MoveNext())
            {
                switch (infoEnum.Name)
                {
                    // The `as` cast leaves _fillings null if the stored value is not a list of
                    // fillings.
                    case "fillings": _fillings = info.GetValue(infoEnum.Name, typeof(List<RailingFilling>)) as List<RailingFilling>; break;
                    case "pole": _pole = (RailingPole)info.GetValue(infoEnum.Name, typeof(RailingPole)); break;
                    case "handrail": _railing = (Handrail)info.GetValue(infoEnum.Name, typeof(Handrail)); break;
                    case "size": _size = (Vector3)info.GetValue(infoEnum.Name, typeof(Vector3)); break;
                    case "Materials": Materials = (AECMaterialList)info.GetValue(infoEnum.Name, typeof(AECMaterialList)); break;
                    case "TexList": TexList = (Transform3DList)info.GetValue(infoEnum.Name, typeof(Transform3DList)); break;
                }
            }
        }

        /// <summary>
        /// Builds handrail, pole and one filling from _size alone, widening the depth to the
        /// deepest of them.
        /// </summary>
        void CreateDefaultContent(BaseRailingProperties props)
        {
            _railing = new Handrail(_size);

            // The segment depth grows to the handrail depth when the handrail is deeper.
            if (_railing.Depth > _size.y)
                _size.y = _railing.Depth;

            // The pole height excludes the handrail height only when a handrail is used.
            _pole = new RailingPole(_size.z - (props.WithHandrail ? _railing.Height : 0));

            if (props.PoleOptions.HasFlag(PoleSettings.WithPoles))
                _size.y = System.Math.Max(_size.y, _pole.WithBase && _pole.Depth < _pole.BaseSize.y ? _pole.BaseSize.y : _pole.Depth);

            _fillings = new List<RailingFilling>();

            // With poles, the last segment gets poles at both ends and every other segment only a
            // start pole.
            PolePlaceOptions poleOption = (PolePlaceOptions)(props.PoleOptions.HasFlag(PoleSettings.WithPoles) ? (IsLastSegment ? PolePlaceOptions.Both : PolePlaceOptions.Start) : PolePlaceOptions.None);

            // Two pole widths are removed when both flags are set, one for a start pole only, none
            // otherwise. For example, width 1 with pole width 0.06 and both poles gives a filling
            // width of 0.88.
            double poleOffset = poleOption.HasFlag(PolePlaceOptions.Start) ? (poleOption.HasFlag(PolePlaceOptions.End) ? _pole.Size.x * 2 : _pole.Size.x) : 0;

            RailingFilling fill = new RailingFilling(new Vector3(_size.x - poleOffset, _size.y, props.WithHandrail ? _size.z - _railing.Height : _size.z), poleOption,_size.x - poleOffset);
            _fillings.Add(fill);

            if (fill.Depth > _size.y)
                _size.y = fill.Depth;
        }

        #endregion Constructors

        /// <summary>
        /// Differences below 1e-5 are ignored. Only fillings are resized; the pole and handrail
        /// keep their sizes.
        /// </summary>
        public override void UpdateLength(double difference)
        {
            if (Util.Abs(difference) < 1e-5)
                return;

            foreach (RailingFilling fill in _fillings)
            {
                fill.UpdateLength(difference);
            }
        }
        #region Dialog Defaults

        /// <summary>
        /// Reads the defaults from the dialog into the railing properties.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            return base.ReadDefaults(eventArgs);
        }

        /// <summary>
        /// Writes the initial values for the dialog.
        /// </summary>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            return base.WriteDefaults(eventArgs);
        }
        #endregion

        /// <summary>
        /// Materials and TexList are cleared after being written, so a later serialization of the
        /// same instance omits them.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("pole", _pole);
            info.AddValue("fillings", _fillings);
            info.AddValue("handrail", _railing);
            info.AddValue("size", _size);
            if (Materials != null)
            {
                info.AddValue("Materials", Materials);
                Materials = null;
            }
            if (TexList != null)
            {
                info.AddValue("TexList", TexList);
                TexList = null;
            }
        }

        #region Properties

        /// <summary>
        /// Gets and sets the railings width.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strLength", AssignablePropertyType.Dynamic)]
        public double Width
        {
            // Only _size.x changes; fillings, pole and handrail are not resized by this setter.
            get { return _size.x; }
            set { _size.x = value; }
        }

        /// <summary>
        /// Gets or sets the railings depth.
        /// </summary>
        public double Depth
        {
            get { return _size.y; }
            set { _size.y = value; }
        }

        /// <summary>
        /// Gets and sets the railing's height.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strHeight", AssignablePropertyType.Dynamic)]
        public double Height
        {
            get { return _size.z; }
            set
            {
                // Changes below 1e-5 are ignored. Handrail position and pole height shift by the
                // difference against the old height, so they must be updated before _size.z is
                // overwritten.
                if (System.Math.Abs(_size.z - value) < 1e-5)
                    return;
                if (_railing != null)
                    _railing.Position.z += value - _size.z;
                if (_pole != null)
                    _pole.Size.z += value - _size.z;
                _size.z = value;
                if (Filling != null)
                {
                    // The expression reduces to the new height minus the handrail height. For
                    // example, a new height of 1.1 with a 0.06 handrail gives a filling height of
                    // 1.04, after which the grid is rebuilt.
                    Filling.Size.z = Filling.Size.z + (value - Filling.Size.z) - (_railing?.Height ?? default);
                    Filling.CreateOrUpdateGrid();
                }
            }
        }

        /// <summary>
        /// Gets the pole.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strPoleSingular", AssignablePropertyType.Root)]
        public RailingPole Pole
        {
            get { return _pole; }
            set { _pole = value; }
        }

        /// <summary>
        /// Gets or sets the filling that makes up vertical structure of the railing.
        /// </summary>
        public List<RailingFilling> Fillings { get => _fillings; set => _fillings = value; }

        /// <summary>
        /// Gets the filling between the poles.
        /// </summary>
       [AssignableProperty(typeof(ResourceHelper), "strFilling", AssignablePropertyType.Root)]
        public RailingFilling Filling
        {
            // Only the first filling is exposed; any further list entries are reached through
            // Fillings.
            get { return _fillings.Count > 0 ? _fillings[0] : null; }
        }

               /// <summary>
        /// Gets the railing.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strHandrail", AssignablePropertyType.Root)]
        public Handrail Handrail
        {
            get { return _railing; }
        }

        /// <summary>
        /// Gets or sets the materials of the RailingAddDialog.
        /// </summary>
        public AECMaterialList Materials { get; set; }

        /// <summary>
        /// Gets or sets the 3D data of the RailingAddDialog.
        /// </summary>
        /// <value>The 3D data of the RailingAddDialog.</value>
        public Transform3DList TexList { get; set; }

        /// <summary>
        /// Gets or sets the PostProcessData
        /// </summary>
        public PostProcessData PostProcessData { get; set; }

        #endregion Properties

        #region Copy

        /// <summary>
        /// The RailingSegment-specific parts are copied only when the destination is a
        /// RailingSegment; other segments receive the base values alone.
        /// </summary>
        public override void CopyValuesTo(PathSegment destination)
        {
            base.CopyValuesTo(destination);
            if(destination is RailingSegment)
                CopyValuesTo((RailingSegment)destination);
        }

        /// <summary>
        /// Fillings and bars are replaced with new copies of each item. A null source pole leaves
        /// the destination's pole as it was, and the handrail is copied into the destination's
        /// existing one when present.
        /// </summary>
        private void CopyValuesTo(RailingSegment destination)
        {
            destination._size.CopyValuesFrom(_size);
            destination._fillings = new List<RailingFilling>();
            foreach (RailingFilling fil in _fillings)
                destination._fillings.Add(new RailingFilling(fil));

            destination._regularbarregularbar = new List<RailingBar>();
            foreach (RailingBar bar in _regularbarregularbar)
                destination._regularbarregularbar.Add(new RailingBar(bar));

            if (_pole != null)
                destination._pole = new RailingPole(_pole);

            if (_railing != null)
            {
                if (destination.Handrail == null)
                    destination._railing = new Handrail(_railing);
                else
                    destination._railing.CopyValuesFrom(_railing);
            }
        }

        /// <summary>
        /// Goes through the copy constructor, so the clone owns separate copies of all parts.
        /// </summary>
        public override object Clone()
        {
            return new RailingSegment(this);
        }
        #endregion

        /// <summary>
        /// Checks if the pole at the given position should be placed or not.
        /// </summary>
        public bool PlacePole(PoleSettings options, int pathsCount, bool atBeginning, bool withPoleOffset)
        {
            // At the start, the first segment of a row gets a pole when regular poles are on,
            // except on the first path without AtBeginning. When regular poles are off, it gets
            // one only on the first path with AtBeginning. Every other case follows WithPoles.
            if (atBeginning)
            {
                if (Index == 0)
                {
                    if (options.HasFlag(PoleSettings.WithPoles))
                    {
                        if (PathIndex == 0 && !options.HasFlag(PoleSettings.AtBeginning))
                            return false;
                        return true;
                    }
                    else if (PathIndex == 0 && options.HasFlag(PoleSettings.AtBeginning))
                        return true;
                }
                return options.HasFlag(PoleSettings.WithPoles);
            }
            // At the end, a segment counts as last if it ends a row and a pole offset is used, or
            // if it is the last segment of the last path. AtEnd must also be set.
            bool isLast = (LastInRow && withPoleOffset) || (IsLastSegment && PathIndex == pathsCount - 1);

            return (IsLastSegment || withPoleOffset) && (isLast && options.HasFlag(PoleSettings.AtEnd));
        }

        /// <summary>
        /// Loads the stabs onto the given stabnode at the segment position.
        /// </summary>
        public SceneNodeList LoadStabs(bool isPreview, ISceneNode stabNode, PathPlaneType planeType, double startZ, bool withHandrail, bool changeScale)
        {
            SceneNodeList instances = new SceneNodeList();
            // A preview lays the segment along the x axis from the origin, keeping only its
            // length.
            Line3 segLine = isPreview ? new Line3(new Vector3(), new Vector3(SegmentLine.Length, 0, 0)) : SegmentLine;

            // Vertical bars are loaded as objects only for grid or horizontal fillings whose
            // vertical grid uses an object profile.
            if (Filling.FillingType == FillingType.Grid || Filling.FillingType == FillingType.Horizontal)
            {
                if (Filling.VerticalGrid.ProfileType == ProfileType.Object)
                {
                    //make offset for the distance between the segment end and the pole
                    double stabLength = segLine.Length - (IsLastSegment ? _pole.Size.x : _pole.Size.x / 2);
                    // The pole gap is a full pole width on the last segment and half elsewhere,
                    // and an x offset trims both ends. For example, with length 2 and pole width
                    // 0.06, the bar length is 1.97 for a regular segment and 1.94 for the last
                    // one.
                    double gridOffset = Filling.VerticalGrid.WithOffsetX ? Filling.VerticalGrid.Offset.x : 0;
                    Poly3 horizontalPathLine = Filling.VerticalGrid.GetHorizontalSweepPath(segLine, false, false, IsLastSegment ? SegmentPosition.LastInPath : LastInRow ? SegmentPosition.LastInRow : SegmentPosition.Regular, false);
                    // Without a sweep path, the instances gathered so far are returned and the
                    // horizontal grid step is skipped.
                    if (horizontalPathLine == null)
                        return instances;
                    instances.AddRange(Filling.VerticalGrid.LoadNodes(
                    stabLength - (2 * gridOffset), new Line3(horizontalPathLine.FirstPoint, horizontalPathLine.LastPoint),
                    stabNode, planeType, startZ, changeScale));
                }
            }
            // Horizontal bars are loaded as objects for grid or vertical fillings whose horizontal
            // grid uses an object profile.
            if ((Filling.FillingType == FillingType.Grid || Filling.FillingType == FillingType.Vertical) &&
                Filling.HorizontalGrid.ProfileType == ProfileType.Object)
            {
                double height = _size.z;
                double handrailOffset = _railing.Height; 

                Line3 horizontalPathLine = new Line3(segLine);
                // On the last segment, the line gets minus the pole width as its second extension.
                horizontalPathLine.Extend(0, IsLastSegment ? -Pole.Width : 0);
                // The handrail's OffsetZ applies only with a connector handrail and a framed
                // horizontal layout, and never for full grid fillings.
                double offset = withHandrail && _railing.WithConnector && Filling.HorizontalGrid.FrameLayout == FrameType.Frame &&
                    Filling.FillingType!=FillingType.Grid ? _railing.OffsetZ : 0;
                instances.AddRange(Filling.HorizontalGrid.LoadNodes(
                    offset, horizontalPathLine,
                    stabNode, planeType, startZ, changeScale));
            }
            return instances;
        }
    }
}
