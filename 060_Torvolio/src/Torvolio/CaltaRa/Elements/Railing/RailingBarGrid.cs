/*
 * Describes the bar filling of one railing panel, turning panel size, offsets, frame layout and
 * spacing into a sorted list of bar positions, and those positions into swept solids or cloned 3D
 * scene nodes. RebuildBars fills barPositions from the current fields. BuildHorizontalBars,
 * BuildVerticalBars and LoadNodes read those positions and use GetHorizontalSweepPath, RealOffset
 * and GetRealHeight to trim and place each bar along a segment's center line. A vertical grid
 * steps its positions up the panel height, otherwise along the panel length. Only Offset and
 * Average rebuild when set, so RebuildBars must run after other layout changes before positions
 * are read.
 */
using System.IO;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CyMath.Collections;
using static Torvolio.CyMath.Util;
using Torvolio.CySolid;
using Torvolio.PrilaZo.IO;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Collections;
using Torvolio.CySolid.Collections;
using Torvolio.CaltaRa.Resources;

namespace Torvolio.CaltaRa.Elements.Railing
{
    /// <summary>
    /// Persistence goes through the private serialization constructor and GetObjectData, so any new
    /// persisted field needs a matching key in both.
    /// </summary>
    [Serializable]
    public class RailingBarGrid : ICopyable<RailingBarGrid>, ISerializable, ICloneable, IProfileObjectProvider,
        ICyDialogDefaultsProvider
    {
        #region Variables
        /// <summary>
        /// Tested in RebuildBars to decide whether a bar landing exactly on 0 or on the end of the
        /// usable length is kept.
        /// </summary>
        private PolePlaceOptions placeOptions;

        /// <summary>
        /// Sorted ascending after each full RebuildBars. For a vertical grid the builders treat a
        /// value as a bar's lower edge and add half the bar width; otherwise a value is a bar
        /// centre measured along the line after RealOffset.x.
        /// </summary>
        private List<double> barPositions = new List<double>();

        /// <summary>
        /// True when positions run up the panel height (size.y) instead of along its length
        /// (size.x).
        /// </summary>
        private bool vertical;

        /// <summary>
        /// Requested gap between bars; zero makes RebuildBars stop before placing any spaced bars.
        /// </summary>
        private double distance = 0.1;

        /// <summary>
        /// x is the panel length along the railing, y its height, as RebuildBars and RealLength
        /// read them.
        /// </summary>
        private readonly Vector2 size = new Vector2();

        /// <summary>
        /// Reference length of a full segment; a shorter horizontal panel scales a fixed barsCount
        /// down against it.
        /// </summary>
        private double defaultLength;

        private Profile2 profile;

        /// <summary>
        /// When true the gap is recomputed so bars spread evenly over the usable length; when false
        /// bars are stepped at exactly distance and any leftover stays at the end.
        /// </summary>
        private bool average = true;

        /// <summary>
        /// withOffsetX applies offset.x at both ends of the length, withOffsetY applies offset.y at
        /// the bottom; useHoleCyl, when set, skips the rescale in LoadAndScaleObject3D.
        /// </summary>
        private bool withOffsetX = true, withOffsetY, useHoleCyl;

        private FillingType fillingType;

        /// <summary>
        /// Load means bars are clones of a 3D node sized by nodeSize; other values sweep the 2D
        /// profile.
        /// </summary>
        private ProfileType profileType;

        /// <summary>
        /// x is the side offset, y the bottom offset and z the top offset, each used only when its
        /// flag is set.
        /// </summary>
        private Vector3 offset = new Vector3();

        /// <summary>
        /// x is the frame profile thickness, removed at both ends of a framed grid; y is the frame
        /// depth that sets the fastener width.
        /// </summary>
        private Vector2 frameSize = new Vector2();

        private FrameType frameLayout;

        /// <summary>
        /// Fixed number of bars, including any fixed offset bars; zero or negative lets RebuildBars
        /// derive the count from distance.
        /// </summary>
        private int barsCount = -1;

        /// <summary>
        /// Gap actually used between bars after RebuildBars; equals distance unless average
        /// recomputes it.
        /// </summary>
        private double averageDistance;

        /// <summary>
        /// withOffsetTop applies offset.z at the top; updateMaterials makes LoadNodes set a
        /// material index on each clone.
        /// </summary>
        private bool withOffsetTop = true, withFastener, updateMaterials;

        /// <summary>
        /// Scene file path, stored relative to the scene default paths when possible; reading
        /// ObjectFile or DefaultObjectFile may rewrite it.
        /// </summary>
        private string objectFile;

        /// <summary>
        /// Index 0 is the overhang at the bottom, index 1 at the top; both feed GetRealHeight and
        /// RealOffset, so the array needs two entries.
        /// </summary>
        private double[] barOverhang = new double[2];

        /// <summary>
        /// Prototype node that LoadNodes clones once per bar; CopyValuesTo does not copy it.
        /// </summary>
        private ISceneNode objectNode;

        private double fastenerHeight = 0.05;

        /// <summary>
        /// With the Default frame layout, makes horizontal bars clip against a bottom line that
        /// follows the terrain instead of running level.
        /// </summary>
        private bool bottomCrossbarFollowTerrain;

        /// <summary>
        /// World extents of the scaled prototype node, refreshed after each load or rescale; in
        /// Load mode it supplies the bar width to RebuildBars.
        /// </summary>
        private Vector3 nodeSize = new Vector3();

        /// <summary>
        /// Extra bottom height added to a vertical grid's length when bottomCrossbarFollowTerrain
        /// is set.
        /// </summary>
        private double fixedOffsetBottom;

        /// <summary>
        /// Pole widths; when fullPoleSize exceeds poleSize, half the difference (accantPole) is an
        /// extra end trim in GetHorizontalSweepPath and an extra shift in RealOffset.
        /// </summary>
        private double fullPoleSize, poleSize;

        #endregion
        #region Konstruktor
        /// <summary>
        /// copy constructor
        /// </summary>
        /// <param name="railingBarGrid"></param>
        public RailingBarGrid(RailingBarGrid railingBarGrid)
        {
            // Field initialisers run first, so barPositions and the vectors exist before
            // CopyValuesTo overwrites them.
            railingBarGrid.CopyValuesTo(this);
        }

        /// <summary>
        /// Reads entries by name in the order the SerializationInfo yields them. Unknown names are
        /// ignored, and absent ones keep their field initialisers, so data written without newer
        /// keys still loads.
        /// </summary>
        private RailingBarGrid(SerializationInfo info, StreamingContext context)
        {
            SerializationInfoEnumerator enumerator = info.GetEnumerator();
            while (enumerator.MoveNext())
            {
                switch (enumerator.Name)
                {
                    case "profile":
                        {
                            profile = (Profile2)info.GetValue(enumerator.Name, typeof(Profile2));
                            break;
                        }

                    case "barPositions":
                        {
                            var barPositionsValue =
                                (List<double>)
                                    info.GetValue(enumerator.Name, typeof(List<double>));
                            // Refills the list created by the initialiser instead of taking the
                            // deserialized instance.
                            barPositions.Clear();
                            barPositions.AddRange(barPositionsValue);
                            break;
                        }

                    case "vertical":
                        {
                            vertical = info.GetBoolean(enumerator.Name);
                            break;
                        }

                    case "placeOptions":
                        {
                            // Enums are stored as integers and cast back; a number with no named
                            // member gives an unnamed enum value rather than an error.
                            placeOptions = (PolePlaceOptions)info.GetInt32(enumerator.Name);
                            break;
                        }

                    case "fillingType":
                        {
                            fillingType = (FillingType)info.GetInt32(enumerator.Name);
                            break;
                        }

                    case "distance":
                        {
                            distance = info.GetDouble(enumerator.Name);
                            break;
                        }

                    case "profileType":
                        {
                            profileType = (ProfileType)info.GetInt32(enumerator.Name);
                            break;
                        }

                    case "offset":
                        {
                            offset =
                                (Vector3)
                                    info.GetValue(enumerator.Name, typeof(Vector3));
                            break;
                        }

                    case "average":
                        {
                            average = info.GetBoolean(enumerator.Name);
                            break;
                        }

                    case "size":
                        {
                            var val =
                                (Vector2)info
                                    .GetValue(enumerator.Name, typeof(Vector2));
                            // size is readonly, so its values are copied into the existing vector.
                            size.CopyValuesFrom(val);
                            break;
                        }

                    case "frameSize":
                        {
                            frameSize =
                                (Vector2)info
                                    .GetValue(enumerator.Name, typeof(Vector2));
                            break;
                        }

                    case "frameLayout":
                        {
                            frameLayout = (FrameType)info.GetInt32(enumerator.Name);
                            break;
                        }

                    // Here and below, stored keys differ from field names (withOffsetPoles,
                    // withOffsetBottom); they must match GetObjectData and ReadDefaults.
                    case "withOffsetPoles":
                        {
                            withOffsetX = info.GetBoolean(enumerator.Name);
                            break;
                        }

                    case "barsCount":
                        {
                            barsCount = info.GetInt32(enumerator.Name);
                            break;
                        }

                    case "withOffsetTop":
                        {
                            withOffsetTop = info.GetBoolean(enumerator.Name);
                            break;
                        }

                    case "withFastener":
                        {
                            withFastener = info.GetBoolean(enumerator.Name);
                            break;
                        }

                    case "objectFile":
                        {
                            objectFile = info.GetString(enumerator.Name);
                            break;
                        }

                    case "barOverhang":
                        {
                            barOverhang =
                                (double[])
                                    info.GetValue(enumerator.Name, typeof(double[]));
                            break;
                        }

                    case "withOffsetBottom":
                        {
                            withOffsetY = info.GetBoolean(enumerator.Name);
                            break;
                        }

                    // Written only when GetObjectData ran with a RailingWriter in the context; the
                    // blob is turned back into the prototype node.
                    case "EmbeddedObjectData":
                        {
                            var objectBlob =
                                (byte[])info.GetValue(enumerator.Name, typeof(byte[]));

                            objectNode =
                                RailingLoader.LoadNode(objectBlob);

                            // Without a node no Load bars can be built, so the type falls back to
                            // swept profile bars.
                            if (objectNode == null)
                            {
                                profileType = ProfileType.Bar;
                            }

                            break;
                        }

                    case nameof(fastenerHeight):
                        {
                            fastenerHeight = info.GetDouble(enumerator.Name);
                            break;
                        }

                    case nameof(nodeSize):
                        {
                            nodeSize = (Vector3)info.GetValue(enumerator.Name, typeof(Vector3));
                            break;
                        }

                    case nameof(defaultLength):
                        {
                            defaultLength = info.GetDouble(enumerator.Name);
                            break;
                        }

                    case nameof(fixedOffsetBottom):
                        {
                            fixedOffsetBottom = info.GetDouble(enumerator.Name);
                            break;
                        }

                    case "bottomCrossbarFollowTerrain":
                        {
                            bottomCrossbarFollowTerrain = info.GetBoolean(enumerator.Name);
                            break;
                        }

                    case nameof(poleSize):
                        {
                            poleSize = info.GetDouble(enumerator.Name);
                            break;
                        }

                    case nameof(fullPoleSize):
                        {
                            fullPoleSize = info.GetDouble(enumerator.Name);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// basic constructor
        /// </summary>
        /// <param name="size"></param>
        /// <param name="frameSize"></param>
        /// <param name="placeOptions"></param>
        /// <param name="average"></param>
        /// <param name="defaultLength"></param>
        /// <param name="offsetBottom"></param>
        /// <param name="vertical"></param>
        public RailingBarGrid(Vector2 size, Vector2 frameSize,
            PolePlaceOptions placeOptions, bool average, double defaultLength, double offsetBottom, bool vertical = false)
        {
            this.average = average;
            this.size = size;
            this.frameSize.CopyValuesFrom(frameSize);
            fixedOffsetBottom = offsetBottom;
            // Closed rectangle of the default bar width and height centred on the origin, so the
            // builders can place the profile by its centre.
            var poly = new Poly2(4, true);
            var hw = RailingSegment.DefaultBarWidth / 2.0;
            var hh = RailingSegment.DefaultBarHeight / 2.0;
            poly.AddPoint(new Vector2(-hw, -hh));
            poly.AddPoint(new Vector2(hw, -hh));
            poly.AddPoint(new Vector2(hw, hh));
            poly.AddPoint(new Vector2(-hw, hh));
            profile = new Profile2(poly);
            this.vertical = vertical;
            this.defaultLength = defaultLength;
            this.placeOptions = placeOptions;

            // Runs before the flags and offset.y below are assigned, so this first layout uses the
            // field initialisers (withOffsetX true, withOffsetY false, withOffsetTop true, zero
            // offset); the values set below take effect at the next RebuildBars.
            RebuildBars();

            withOffsetY = !vertical;

            // Reading DefaultObjectFile also writes objectFile, choosing the file by the vertical
            // flag.
            objectFile = DefaultObjectFile;
            offset.y = 0.1;
            withOffsetTop = !vertical;
            withOffsetX = false;
        }
        #endregion

        /// <summary>
        /// Recalculates the bar positions from the current size, offsets and distance.
        /// </summary>
        public void RebuildBars()
        {
            // Works in three stages: trim the raw length by offsets and frames and add fixed
            // offset bars, derive count and gap, then step positions from a start value. Example
            // (horizontal, no offsets, Default frame): size.x 2.0, bar width 0.04, distance 0.1,
            // average on, barsCount -1 gives step 0.14, 14 bars, gap (2.0 - 14 * 0.04) / 15 =
            // 0.096 and centres 0.116, 0.252, … 1.884.
            barPositions.Clear();
            var count = barsCount;
            // A vertical grid spans the height, extended by fixedOffsetBottom when bars follow the
            // terrain.
            var length = vertical ? size.y + (bottomCrossbarFollowTerrain ? fixedOffsetBottom : 0.0) : size.x;
            var placeCount = 0;

            // A horizontal panel shorter than defaultLength keeps the density of a full one:
            // size.x 1.0, defaultLength 2.0 and barsCount 9 give 0.5 + 4.5 = 5 bars.
            if (length < defaultLength - 1e-05 && !vertical && barsCount > 0)
            {
                count = CyMath.Util.RoundToInt(0.5 + size.x / defaultLength * barsCount);
            }

            // Load bars take their thickness from the node extents along the stepping axis (z when
            // vertical, x otherwise); profile bars use the width of the profile's bounding box.
            var barWidth = ProfileType != ProfileType.Load
                ? profile.GetBBox().Width
                : vertical ? nodeSize.z : nodeSize.x;
            var position = 0.0;
            // Kept untrimmed so the top offset bar can be placed from the full height.
            var fullLength = length;

            if (vertical)
            {
                // Framed layouts lose one frame thickness at the top and one at the bottom.
                if (FrameLayout != FrameType.Default)
                {
                    length -= 2.0 * frameSize.x;
                }
                if (withOffsetTop)
                {
                    length -= offset.z;
                }
                if (WithOffsetY)
                {
                    length -= offset.y;
                }
                // With the Default layout each offset in use gets its own fixed bar, which also
                // consumes one bar of a fixed count and one bar width of length.
                if (FrameLayout == FrameType.Default)
                {
                    if (WithOffsetTop)
                    {
                        // The top bar's lower edge sits offset.z plus one bar width below the full
                        // height.
                        barPositions.Add(fullLength - offset.z - barWidth);
                        length -= barWidth;
                        count--;
                    }
                    if (WithOffsetY)
                    {
                        barPositions.Add(offset.y);
                        length -= barWidth;
                        count--;
                    }
                }
            }

            if (!vertical)
            {
                if (WithOffsetX)
                {
                    length -= 2.0 * offset.x;
                }
                // A Frame layout gives both ends to the frame; otherwise, with a side offset,
                // fixed bars go at 0 and at the end of the trimmed length.
                if (FrameLayout == FrameType.Frame)
                {
                    length -= frameSize.x * 2.0;
                }
                else if (WithOffsetX)
                {
                    barPositions.Add(0.0);
                    barPositions.Add(length - barWidth);
                    length -= 2.0 * barWidth;
                    count -= 2;
                }
            }

            // Pitch between consecutive positions: one gap plus one bar.
            var step = distance + barWidth;
            if (distance != 0.0)
            {
                averageDistance = distance;
                if (average)
                {
                    // The count comes from barsCount when set, else from how many whole steps fit;
                    // a free count gains one bar when the leftover exceeds a full gap. The free
                    // length is then split into placeCount + 1 equal gaps, one before the first
                    // bar and one after the last.
                    placeCount = count > 0 ? count : (int)(length / step);
                    if (length - step * placeCount > distance && count < 1)
                    {
                        placeCount++;
                    }
                    var space = length - placeCount * barWidth;
                    space /= placeCount + 1;
                    averageDistance = space;
                }
                else
                {
                    // Without averaging bars keep the exact gap.
                    placeCount = (int)(length / step);
                }
            }
            else
            {
                // With zero distance no spaced bars are placed; fixed offset bars already added
                // stay unsorted, and averageDistance keeps its previous value.
                return;
            }

            // Start value for a vertical grid: above the bottom offset (and, with the Default
            // layout, past the bottom fixed bar) plus one gap, with frames pushing it up by their
            // thickness.
            if (vertical)
            {
                if (withOffsetY)
                {
                    position = offset.y;
                    if (frameLayout == FrameType.Default)
                    {
                        position += averageDistance + barWidth;
                    }
                }
                else
                {
                    position += averageDistance;
                }
                if (FrameLayout == FrameType.Frame || FrameLayout == FrameType.Default)
                {
                    position += frameSize.x;
                    if (withOffsetY)
                    {
                        position += averageDistance;
                    }
                }
            }
            else
            {
                // A horizontal grid starts at the centre of the first bar, one gap in; with a side
                // offset outside a Frame layout it moves another half bar to clear the fixed bar
                // at 0.
                position = averageDistance + barWidth / 2.0;
                if (frameLayout != FrameType.Frame && WithOffsetX)
                {
                    position += barWidth / 2.0;
                }
            }

            // Values exactly at 0, or within 1e-05 of the usable length, are kept only when
            // placeOptions.HasFlag(PolePlaceOptions.None) is true; reaching the end always stops
            // the loop.
            for (var i = 0; i < placeCount; i++)
            {
                if (position == 0.0)
                {
                    if (placeOptions.HasFlag(PolePlaceOptions.None))
                    {
                        barPositions.Add(0.0);
                    }
                }
                else
                {
                    if (Math.Abs(position - length) < 1e-05)
                    {
                        if (!placeOptions.HasFlag(PolePlaceOptions.None))
                        {
                            break;
                        }
                        barPositions.Add(position);
                        break;
                    }
                    barPositions.Add(position);
                }
                position += averageDistance + barWidth;
            }

            // Fixed offset bars were added first and out of order, so the list is rebuilt sorted
            // ascending. This replaces the list object, so a list taken earlier from BarPositions
            // no longer sees updates.
            barPositions = new List<double>(barPositions.OrderBy(p => p));
        }

        #region Eigenschaften / Konstrukteursarbeit

        /// <summary>
        /// Gets or sets the distance of the fillings.
        /// </summary>
        /// <value>The distance.</value>
        public double Distance
        {
            get { return distance; }
            // Does not rebuild positions; RebuildBars must be called after changing it.
            set
            {
                distance = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="RailingBarGrid"/> is
        /// vertical.
        /// </summary>
        /// <value><c>true</c> if vertical; otherwise, <c>false</c>.</value>
        public bool Vertical
        {
            get { return vertical; }
        }

        /// <summary>
        /// Gets the bar positions.
        /// </summary>
        /// <value>The bar positions.</value>
        public List<double> BarPositions
        {
            get { return barPositions; }
        }

        /// <summary>
        /// Gets or sets the type of the filling.
        /// </summary>
        /// <value>The type of the filling.</value>
        public FillingType FillingType
        {
            get { return fillingType; }
            set { fillingType = value; }
        }

        /// <summary>
        /// Gets the profile.
        /// </summary>
        /// <value>The profile.</value>
        public Profile2 Profile
        {
            get { return profile; }
        }

        public string ObjectFile
        {
            get
            {
                // Resolves against the scene default paths. Reading has side effects: if the file
                // does not exist, objectFile is cut to the part after "objects" with a leading
                // "*", and if that still does not resolve, the default file is returned, which
                // rewrites objectFile again.
                var path = IOManager.IORegistry[CyFileType.Scene].DefaultPaths.GetAbsolutePath(objectFile);

                if (path != null)
                {

                    if (File.Exists(path))
                    {
                        return path;
                    }

                    var index = objectFile.IndexOf("objects", StringComparison.OrdinalIgnoreCase);

                    if (index > -1)
                    {
                        // cut off everything before objects
                        objectFile = objectFile.Substring(index + "objects".Length);

                        // make it refer to a nonexisting file with * 
                        objectFile = objectFile.Insert(0, "*"); 
                    }


                    var currentPath = IOManager.IORegistry[CyFileType.Scene].DefaultPaths.GetAbsolutePath(objectFile);
                    if (!File.Exists(currentPath))
                    {
                        return DefaultObjectFile;
                    }
                }

                // Reached when the first resolve gave null or the rewritten path exists.
                return IOManager.IORegistry[CyFileType.Scene].DefaultPaths.GetAbsolutePath(objectFile);
            }
            set
            {
                // Stores a path relative to the default scene paths when one can be made, else the
                // value as given.
                var path = IOManager.IORegistry[CyFileType.Scene].DefaultPaths.GetRelativePath(value);
                objectFile = path ?? value;
            }
        }

        public Vector3 NodeSize
        {
            get { return nodeSize; }
        }

        /// <summary>
        /// Gets the plane position.
        /// </summary>
        /// <value>The plane position.</value>
        public AxisType PlanePosition
        {
            get
            {
                return vertical ? AxisType.X : AxisType.Z;
            }
        }

        /// <summary>
        /// Gets a value indicating whether [allow3 D objects].
        /// </summary>
        /// <value><c>true</c> if [allow3 D objects]; otherwise, <c>false</c>.</value>
        public bool Allow3DObject
        {
            get { return true; }
        }

        /// <summary>
        /// When set, LoadNodes reloads the prototype node once and clears the flag.
        /// </summary>
        public bool ReloadObject { get; set; }

        public ProfileType ProfileType
        {
            get { return profileType; }
            set { profileType = value; }
        }

        public Vector3 Offset
        {
            get { return offset; }
            // Unlike most setters this rebuilds positions immediately.
            set
            {
                offset = value;
                RebuildBars();
            }
        }

        public bool Average
        {
            get
            {
                return average;
            }
            set
            {
                // Skips the rebuild when the value is unchanged.
                if (average == value)
                {
                    return;
                }
                average = value;
                RebuildBars();
            }
        }

        #endregion

        #region Eigenschaften
        public FrameType FrameLayout
        {
            get { return frameLayout; }
            // Does not rebuild, though RebuildBars reads it for frame trimming and start
            // positions.
            set { frameLayout = value; }
        }

        public Vector2 FrameSize
        {
            get { return frameSize; }
        }

        public Vector2 Size
        {
            get { return size; }
        }

        public bool WithOffsetX
        {
            get { return withOffsetX; }
            set { withOffsetX = value; }
        }

        public bool WithOffsetY
        {
            get { return withOffsetY; }
            set { withOffsetY = value; }
        }

        public int BarsCount
        {
            get { return barsCount; }
            // A positive value fixes the count at the next RebuildBars.
            set { barsCount = value; }
        }

        public double AverageDistance
        {
            get { return averageDistance; }
        }

        public bool WithOffsetTop
        {
            get { return withOffsetTop; }
            set { withOffsetTop = value; }
        }

        public double RealLength
        {
            // Usable height: size.y minus whichever bottom and top offsets apply, for vertical
            // grids only; horizontal grids return size.y unchanged.
            get
            {
                var height = size.y;

                if (vertical)
                {
                    if (withOffsetY)
                    {
                        height -= offset.y;
                    }
                    if (withOffsetTop)
                    {
                        height -= offset.z;
                    }
                }
                return height;
            }
        }

        public Vector3 RealOffset
        {
            get
            {
                // BarGrid offset is weird, that is why there are so many ifs
                var off = new Vector3();
                // A Frame layout adds half a frame thickness to x here and again further down, a
                // full thickness in total.
                var width = frameLayout == FrameType.Frame ? frameSize.x / 2.0 : 0.0;

                // depth is half a frame thickness for horizontal grids and for vertical grids with
                // a Frame layout, else zero; it feeds z only when no bottom overhang replaces it.
                var depth = vertical && frameLayout == FrameType.Frame || !vertical
                    ? frameSize.x / 2.0
                    : 0.0;

                off.x = (withOffsetX ? offset.x : 0) + width;

                // A horizontal grid with a side offset and no Frame moves past half of the fixed
                // end bar, whose width comes from the node or the profile.
                if (!vertical && frameLayout != FrameType.Frame && WithOffsetX)
                {
                    off.x += ProfileType == ProfileType.Load ? nodeSize.x / 2.0 : profile.GetBBox().Width / 2.0;
                }
                // Adds the pole plus half its excess over the narrower pole size. Example:
                // poleSize 0.08 and fullPoleSize 0.12 add 0.08 + 0.02 = 0.10.
                if (poleSize < fullPoleSize)
                {
                    off.x += poleSize + (fullPoleSize - poleSize) / 2.0;
                }
                else
                {
                    off.x += poleSize;
                }

                if (frameLayout == FrameType.Frame)
                {
                    off.x += frameSize.x / 2.0;
                }
                // y holds the top offset less the top overhang; horizontal grids then add half a
                // frame thickness.
                if (WithOffsetTop)
                {
                    off.y = offset.z;
                    off.y -= barOverhang[1];
                }

                if (!vertical)
                {
                    off.y += frameSize.x / 2.0;
                }

                if (withOffsetY)
                {
                    off.z = offset.y;
                }

                // For horizontal grids with a bottom overhang, z is offset.y (when used) minus
                // that overhang; in every other case it is depth plus offset.y when used.
                if (!vertical && barOverhang[0] > 1e-05)
                {
                    off.z = off.z - barOverhang[0];
                }
                else
                {
                    off.z = depth + (withOffsetY ? offset.y : 0.0);
                }

                return off;
            }
        }

        public double[] BarOverhang
        {
            get { return barOverhang; }
            set { barOverhang = value; }
        }

        public bool WithFastener
        {
            get { return withFastener; }
            set { withFastener = value; }
        }

        public double FastenerHeight
        {
            get { return fastenerHeight; }
            set { fastenerHeight = value; }
        }

        public ISceneNode ObjectNode
        {
            get { return objectNode; }
            set
            {
                objectNode = value;
            }
        }

        public double FixedOffsetBottom
        {
            get { return fixedOffsetBottom; }
            set { fixedOffsetBottom = value; }
        }

        public double FastenerWidth { get; private set; }

        public bool BottomCrossbarFollowTerrain
        {
            get { return bottomCrossbarFollowTerrain; }
            set { bottomCrossbarFollowTerrain = value; }
        }

        public double FullPoleSize
        {
            get { return fullPoleSize; }
            set { fullPoleSize = value; }
        }

        public double PoleSize
        {
            get { return poleSize; }
            set { poleSize = value; }
        }

        public string DefaultObjectFile
        {
            get
            {
                // The getter writes objectFile: horizontal grids get
                // Strings.strVertStabDefaultFile, vertical ones Strings.strHoriStabDefaultFile,
                // both under the relative default scene path.
                if (!vertical)
                {
                    objectFile =
                        Path.Combine(IOManager.IORegistry[CyFileType.Scene]
                            .DefaultPaths.GetRelativePath(
                                IOManager.IORegistry[CyFileType.Scene].DefaultPaths
                                    .GetDefaultPath()), Strings.strVertStabDefaultFile);
                }
                else
                {
                    objectFile =
                        Path.Combine(IOManager.IORegistry[CyFileType.Scene]
                            .DefaultPaths.GetRelativePath(
                                IOManager.IORegistry[CyFileType.Scene].DefaultPaths
                                    .GetDefaultPath()), Strings.strHoriStabDefaultFile);
                }

                return objectFile;
            }
        }

        #endregion

        #region interfaces
        public void CopyValuesTo(RailingBarGrid destination)
        {
            // Copies every layout field but not objectNode or ReloadObject. A new copy therefore
            // loads its node from objectFile in LoadNodes, while an existing destination keeps its
            // own node.
            var railingBarGrid = destination;

            if (railingBarGrid.profile == null)
            {
                // Profile values go into the destination's own instance, which is created if it
                // has none.
                railingBarGrid.profile = new Profile2();
            }
            profile.CopyValuesTo(railingBarGrid.profile);
            railingBarGrid.vertical = vertical;
            railingBarGrid.placeOptions = placeOptions;
            railingBarGrid.fillingType = fillingType;
            railingBarGrid.distance = distance;
            railingBarGrid.barPositions.Clear();
            // Positions are copied, not recomputed, so the copy matches the source even if its own
            // fields would lay bars out differently.
            railingBarGrid.barPositions.AddRange(barPositions);
            railingBarGrid.profileType = profileType;
            railingBarGrid.average = average;
            railingBarGrid.offset.CopyValuesFrom(offset);

            railingBarGrid.size.CopyValuesFrom(size);
            railingBarGrid.frameSize.CopyValuesFrom(frameSize);
            railingBarGrid.frameLayout = frameLayout;
            railingBarGrid.barsCount = barsCount;
            railingBarGrid.withOffsetTop = withOffsetTop;
            railingBarGrid.withOffsetX = withOffsetX;
            railingBarGrid.withOffsetY = withOffsetY;

            railingBarGrid.objectFile = objectFile;
            // A fresh two-element array, so the two grids do not share overhang values.
            railingBarGrid.barOverhang = new[] { barOverhang[0], barOverhang[1] };
            railingBarGrid.withFastener = withFastener;
            railingBarGrid.fastenerHeight = fastenerHeight;
            railingBarGrid.nodeSize.CopyValuesFrom(nodeSize);
            railingBarGrid.defaultLength = defaultLength;
            railingBarGrid.fixedOffsetBottom = fixedOffsetBottom;
            railingBarGrid.bottomCrossbarFollowTerrain = bottomCrossbarFollowTerrain;
            railingBarGrid.fullPoleSize = fullPoleSize;
            railingBarGrid.poleSize = poleSize;
            railingBarGrid.averageDistance = averageDistance;
        }

        /// <summary>
        /// Copy all values of the given object to this object. The given object must be already initialized. (not null)
        /// </summary>
        /// <param name="source">The object to read the values from</param>
        public void CopyValuesFrom(RailingBarGrid source)
        {
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Gets the object data.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Key names must match the switch in the serialization constructor; several differ
            // from the field names.
            info.AddValue("profile", profile);
            info.AddValue("vertical", vertical);
            info.AddValue("placeOptions", (int)placeOptions);
            info.AddValue("fillingType", (int)fillingType);
            info.AddValue("distance", distance);
            info.AddValue("barPositions", barPositions);
            info.AddValue("profileType", profileType);
            info.AddValue("average", average);
            info.AddValue("offset", offset);

            info.AddValue("size", size);
            info.AddValue("frameSize", frameSize);
            info.AddValue("frameLayout", frameLayout);
            info.AddValue("withOffsetPoles", withOffsetX);
            info.AddValue("barsCount", barsCount);
            // Reading ObjectFile can rewrite objectFile (see the getter), so the stored value is
            // the rewritten one.
            var objectMayBeAFile = ObjectFile;
            info.AddValue("objectFile", objectFile);
            info.AddValue("barOverhang", barOverhang);
            info.AddValue("withOffsetBottom", withOffsetY);
            info.AddValue("withOffsetTop", withOffsetTop);
            info.AddValue("withFastener", withFastener);
            info.AddValue(nameof(fastenerHeight), fastenerHeight);
            info.AddValue(nameof(nodeSize), nodeSize);
            info.AddValue(nameof(fixedOffsetBottom), fixedOffsetBottom);
            info.AddValue(nameof(bottomCrossbarFollowTerrain), bottomCrossbarFollowTerrain);
            info.AddValue(nameof(fullPoleSize), fullPoleSize);
            info.AddValue(nameof(poleSize), poleSize);

            // The prototype node is embedded only when writing goes through a RailingWriter
            // carried in the context; otherwise only the file path is stored.
            var serContext = context.Context as SerializationContext;
            var fwWriter = (serContext?.CurrentWriter as RailingWriter);
            if (fwWriter != null)
            {
                var data = RailingWriter.SaveNode(objectFile, objectNode, fwWriter);

                if (data != null)
                {
                    info.AddValue("EmbeddedObjectData", data.ToArray());
                }
            }
        }

        public object Clone()
        {
            return new RailingBarGrid(this);
        }

        /// <summary>
        /// Loads the nodes.
        /// </summary>
        /// <param name="additionalHeight">The additional height.</param>
        /// <param name="centerLine">The center line.</param>
        /// <param name="stabNode">The stab node.</param>
        /// <param name="planeType">Type of the plane.</param>
        /// <param name="startZ">The start Z.</param>
        /// <param name="changeScale"></param>
        public SceneNodeList LoadNodes(double additionalHeight, Line3 centerLine, ISceneNode stabNode,
            PathPlaneType planeType, double startZ, bool changeScale)
        {
            // Ensures a prototype node exists and is sized for this segment, then clones it once
            // per bar position and moves and rotates each clone onto the center line. Returns an
            // empty list when no node can be had or the sweep path collapses.
            var nodes = new SceneNodeList();

            // Level copy of the line unless following the terrain; dz is how far the requested
            // start height lies from the copy's start.
            var copyOfLine = makeCopy(centerLine, (planeType != PathPlaneType.FollowTerrain));

            var dz = startZ - copyOfLine.p1.z;

            // A new or forced load rescales the node and rebuilds positions, since Load bars take
            // their width from nodeSize.
            if (objectNode == null || ReloadObject)
            {
                ReloadObject = false;
                // Gives up only when loading fails and no earlier node exists.
                if (!LoadAndScaleObject3D(changeScale, copyOfLine, additionalHeight, stabNode) && objectNode == null)
                {
                    return nodes;
                }
                RebuildBars();
            }
            else
            {
                // An existing node is rescaled on one axis, to the line length when vertical or to
                // the real height otherwise; factors within 1e-05 of 1 are ignored.
                var extends = objectNode.GetWorldExtends();
                if (vertical)
                {
                    var scaleX = copyOfLine.Length / extends.x;
                    if (Math.Abs(scaleX - 1.0) > 1e-05)
                    {
                        objectNode.TransformControl.ScaleBy(scaleX, 1.0, 1.0);
                    }
                }
                else
                {
                    var scaleZ = GetRealHeight(additionalHeight) / extends.z;
                    if (Math.Abs(scaleZ - 1.0) > 1e-05)
                    {
                        objectNode.TransformControl.ScaleBy(1.0, 1.0, scaleZ);
                    }
                }
            }

            // Taken from the scaled prototype; the vertical branch re-reads it per clone because
            // clipping changes its x.
            nodeSize = objectNode.GetWorldExtends();

            var line2 = new Line2(centerLine);
            // Computed once here; RealOffset builds a new vector on every read.
            var offsetX = RealOffset.x;

            var sweepPath = GetHorizontalSweepPath(centerLine, false, false, SegmentPosition.Inside,
                planeType != PathPlaneType.FollowTerrain);
            if (sweepPath == null)
            {
                return nodes;
            }

            // pathLine is reused for every bar and reset after clipping.
            var pathLine = new Line3(sweepPath.FirstPoint, sweepPath.LastPoint);
            var bottomLine = new Line3(centerLine);
            bottomLine.Translate(0, 0, RealOffset.z);
            startZ = pathLine.p1.z;

            foreach (var bary in barPositions)
            {
                // The parameter is reused to hold each clone.
                stabNode = objectNode.Clone(false, false);

                if (vertical)
                {
                    var shift = 0.0;
                    nodeSize = stabNode.GetWorldExtends();
                    Vector3 position;

                    // Raises the path to the bar's centre height and clips it where it meets the
                    // terrain-following bottom line, cutting the lower end so the bar stops at
                    // that line.
                    if (bottomCrossbarFollowTerrain && frameLayout == FrameType.Default)
                    {
                        pathLine.Translate(0, 0, bary + nodeSize.z / 2.0);
                        var intersection = pathLine.IntersectionNew(bottomLine);
                        if (intersection.IsIntersectingAndOnBothElements
                            && intersection.Intersection3.GetDistanceTo(pathLine.p1) < pathLine.Length)
                        {
                            if (bottomLine.p1.z < pathLine.p1.z)
                            {
                                pathLine.p2.CopyValuesFrom(intersection.Intersection3);
                            }
                            else
                            {
                                pathLine.p1.CopyValuesFrom(intersection.Intersection3);
                                // When the start is cut, shift moves the centre so the shortened
                                // bar still ends where the full bar did. Example: a 2.0 bar cut to
                                // 1.5 gives shift 0.5 and a centre at p1.x + 0.75 + 0.5, so its
                                // end stays at p1.x + 2.0.
                                shift = nodeSize.x - pathLine.Length;
                            }

                            // shorten the bar to the terrain following bottom line
                            stabNode.TransformControl.ScaleBy(pathLine.Length / nodeSize.x, 1.0, 1.0);
                            nodeSize.x = pathLine.Length;
                        }

                        pathLine.p1.CopyValuesFrom(sweepPath.FirstPoint);
                        pathLine.p2.CopyValuesFrom(sweepPath.LastPoint);
                    }

                    // Places the clone along x from the line start in unrotated space; the
                    // rotations below turn it about the start point into the line direction.
                    position = new Vector3(copyOfLine.p1.x + nodeSize.x / 2.0 + shift, copyOfLine.p1.y,
                        startZ + bary + nodeSize.z / 2.0);
                    stabNode.TransformControl.MoveBy(position);

                    // Terrain-following panels tilt the bar about Y by the line's slope, pivoting
                    // at bar height above the point offsetX along the line.
                    if (planeType == PathPlaneType.FollowTerrain)
                    {
                        position = copyOfLine.CreateCollinearPoint(offsetX);
                        stabNode.TransformControl.Rotate(
                            new Vector3(position.x, position.y,
                                position.z + bary + nodeSize.z / 2.0 + RealOffset.z + dz),
                            Vector3.unitY, -centerLine.GetAngleTo(PlaneType.XY));
                    }

                    stabNode.TransformControl.Rotate(new Vector3(copyOfLine.p1.x, copyOfLine.p1.y, copyOfLine.p1.z),
                        Vector3.unitZ, -line2.Angle);

                    if (updateMaterials)
                    {
                        stabNode.SolidMaterialIndex = 1;
                    }
                }
                else
                {
                    Vector3 position;
                    var height = nodeSize.z;

                    // Top-planar panels stretch each bar to reach the level top line above it.
                    if (planeType == PathPlaneType.FollowTerrainTopPlanar)
                    {
                        var topLine = new Line3(copyOfLine.p1, copyOfLine.p2);
                        topLine.Translate(new Vector3(0, 0, size.y - RealOffset.z));

                        position = centerLine.CreateCollinearPoint(bary + offsetX);
                        height = topLine.PerpendicularPoint(position).z - position.z;
                        stabNode.TransformControl.ScaleBy(1.0, 1.0, height / nodeSize.z);
                    }
                    else
                    {
                        position = copyOfLine.CreateCollinearPoint(bary + offsetX);
                    }

                    // A bottom overhang lowers the bar by the overhang plus half a frame
                    // thickness, cancelling the frame term on the next line. Without one: height
                    // 0.88, offset.y 0.1 and frame 0.04 put the centre at 0.44 + 0.1 + 0.02 =
                    // 0.56.
                    var overhang = barOverhang[0] != 0.0 ? barOverhang[0] + frameSize.x / 2.0 : 0.0;
                    position.z += height / 2.0 + offset.y + frameSize.x / 2.0 - overhang;

                    stabNode.TransformControl.MoveBy(position);
                    stabNode.TransformControl.Rotate(position, Vector3.unitZ, -line2.Angle);

                    if (updateMaterials)
                    {
                        stabNode.SolidMaterialIndex = 2;
                    }
                }

                nodes.Add(stabNode);
            }

            return nodes;
        }

        /// <summary>
        /// Height a bar must span: size.y, less the bottom offset when used, plus additionalHeight.
        /// Framed layouts also subtract the top offset and add the top overhang, and the bottom
        /// overhang is always added. A zero overhang instead removes half a frame thickness at that
        /// end. Example: size.y 1.0, offset.y 0.1 used, Default layout, no overhang, frame 0.04
        /// gives 0.9 - 0.02 = 0.88.
        /// </summary>
        public double GetRealHeight(double additionalHeight)
        {
            var height = size.y;

            if (withOffsetY)
            {
                height -= offset.y;
            }

            height += additionalHeight;
            if (frameLayout != FrameType.Default)
            {
                height -= Offset.z;
                height += barOverhang[1];

                if (barOverhang[1] < 1e-05)
                {
                    height -= frameSize.x / 2.0;
                }
            }
            height += barOverhang[0];

            if (barOverhang[0] < 1e-05)
            {
                height -= frameSize.x / 2.0;
            }

            return height;
        }

        /// <summary>
        /// Builds one fastener solid, a rectangle fastenerHeight wide and 5/1000 wider than the
        /// frame depth on each side, swept along the center line. It also records the sweep length
        /// in FastenerWidth, which BuildVerticalBars evaluates before BuildFasteners runs.
        /// </summary>
        public Solid GetFastenerSolid(Line3 centerLine, double poleWidth)
        {
            var fastener = new Poly3();
            var line = new Line2(centerLine);
            var fastenerSolid = new Solid();

            var bottomOffset = withOffsetY ? offset.y : 0.0;
            var topOffset = withOffsetTop ? offset.z : 0.0;
            // height is the panel height inside both frame rails and the offsets in use; offZ sets
            // the fastener one sixth of it above the bottom rail centre, plus half fastenerHeight.
            var height = size.y - frameSize.x * 2 - bottomOffset - topOffset;

            var center = poleSize / 2.0 + frameSize.x / 2.0 + offset.x;

            // Trims half a full pole from the start, then puts p2 at distance center from the new
            // start.
            line.Extend(-fullPoleSize / 2.0, 0);
            line.p2 = line.CreateCollinearPoint(center);

            var offZ = centerLine.p1.z;
            offZ += bottomOffset + frameSize.x / 2.0;
            offZ += height / 6.0;
            offZ += fastenerHeight / 2.0;

            fastener.Points.Add(new Vector3(fastenerHeight, -(frameSize.y / 2.0 + 5/1000.0), 0));
            fastener.Points.Add(new Vector3(fastenerHeight, frameSize.y / 2.0 + 5 / 1000.0, 0));
            fastener.Points.Add(new Vector3(0, frameSize.y / 2.0 + 5 / 1000.0, 0));
            fastener.Points.Add(new Vector3(0, -frameSize.y / 2.0 - 5 / 1000.0, 0));
            fastener.Closed = true;

            FastenerWidth = line.Length;

            var poly = new Poly3(new Vector3List { new Vector3(line.p1), new Vector3(line.p2) });

            fastenerSolid.Sweep(fastener, poly, 6, 6, 6, 6);
            fastenerSolid.Translate(0, 0, offZ);

            return fastenerSolid;
        }

        /// <summary>
        /// Only vertical requests return points: heights at a quarter and three quarters of size.y,
        /// each at x = parentWidth/2 and at size.x less both side offsets; otherwise the list is
        /// empty. The parameter shadows the field.
        /// </summary>
        public List<Vector3> GetFastenerPositions(bool vertical, double parentWidth)
        {
            var list = new List<Vector3>();

            if (vertical)
            {
                var x = size.x - offset.x * 2;

                list.Add(new Vector3(parentWidth / 2.0, 0, size.y / 4.0));
                list.Add(new Vector3(parentWidth / 2.0, 0, 3 * (size.y / 4.0)));

                list.Add(new Vector3(x, 0, size.y / 4.0));
                list.Add(new Vector3(x, 0, 3 * (size.y / 4.0)));
            }

            return list;
        }

        /// <summary>
        /// Returns the line trimmed at the start by offset1 and at the end by offset2 as a
        /// two-point path; a negative offset lengthens that end. accantPole is half of any excess
        /// of fullPoleSize over poleSize, clamped at zero: 0.12 and 0.08 give 0.02.
        /// </summary>
        public Poly3 GetHorizontalSweepPath(Line3 baseLine, bool withPoleOffset, bool isFrame = false, SegmentPosition segPos = SegmentPosition.Inside, bool isPlanar = false)
        {
            withPoleOffset = false;
            var line = makeCopy(baseLine, isPlanar);

            //wenn bar mit Fußpunkte dann wird sie um die pole-disanz - ende berkürz
            var accantPole = (fullPoleSize - poleSize) / 2.0;

            if (accantPole < 0)
            {
                accantPole = 0;
            }

            // backbone für konstellateion des pannels
            double offset1 = 0.0;
            double offset2 = 0.0;
            // Horizontal grids that are not frame pieces keep both offsets at zero, so their path
            // is the whole, possibly levelled, line.
            if (vertical || isFrame)
            {
                if (frameLayout == FrameType.Frame
                    || isFrame && (frameLayout == FrameType.Default || !vertical))
                {
                    // For frame pieces with fasteners in a Frame layout, the trims include the
                    // side offset; otherwise the end trim depends only on the segment position.
                    if (isFrame) //(Offest 1 = h oben oder anfang vom bar, offset2 = h unten oder ende vom bar)
                    {
                        // item is frame
                        if (withFastener && frameLayout == FrameType.Frame)
                        {
                            // bar + additional + accantPole + overhang
                            offset1 = poleSize + (WithOffsetX ? offset.x : 0) + accantPole;

                            offset2 = WithOffsetX ? offset.x : 0.0;
                            offset2 -= accantPole;

                            if (segPos == SegmentPosition.LastInPath)
                            {
                                // The last segment of the path ends before its closing pole.
                                offset2 = fullPoleSize - accantPole + offset.x;
                            }

                            if (segPos == SegmentPosition.LastInRow)
                            {
                                offset2 += poleSize / 2.0 + accantPole;
                            }
                        }
                        else
                        {
                            offset1 = poleSize + accantPole;

                            if (segPos == SegmentPosition.Inside)
                            {
                                offset2 = -accantPole;
                            }
                            else if (segPos == SegmentPosition.LastInRow)
                            {
                                offset2 = poleSize / 2.0;
                            }
                            else if (segPos == SegmentPosition.LastInPath)
                            {
                                offset2 = poleSize + accantPole;
                            }
                        }
                    }
                    else
                    {
                        // bar is not frame
                        offset1 = withPoleOffset ? 0.0 : poleSize;
                        offset1 += frameSize.x / 2.0;
                        offset2 += frameSize.x / 2.0;

                        // offset1 = the offset from on top of the pole, cut coming bars
                        offset1 += accantPole;
                        offset2 -= accantPole;

                        if (WithOffsetX)
                        {
                            offset1 += offset.x;
                            offset2 += offset.x;
                        }

                        if (segPos == SegmentPosition.LastInPath)
                        {
                            offset2 = frameSize.x / 2.0 + fullPoleSize - accantPole + offset.x;
                        }

                        if (segPos == SegmentPosition.LastInRow)
                        {
                            offset2 = frameSize.x / 2.0 + poleSize / 2.0 + offset.x;
                        }
                    }
                }
                else
                {
                    // Example with poleSize 0.08 and fullPoleSize 0.12: the start trim is 0.06.
                    // For non-frame pieces the end is -0.06 Inside (running into the next pole), 0
                    // LastInRow and 0.06 LastInPath; frame pieces get 0, -0.02 and 0.10.
                    offset1 = fullPoleSize / 2.0;

                    if (isFrame)
                    {
                        if (segPos == SegmentPosition.LastInRow)
                        {
                            offset2 -= accantPole;
                        }
                        if (segPos == SegmentPosition.LastInPath)
                        {
                            offset2 += - accantPole + fullPoleSize;
                        }
                    }
                    else
                    {
                        offset2 = -accantPole - poleSize / 2.0;
                        if (segPos == SegmentPosition.LastInRow)
                        {
                            offset2 = fullPoleSize / 2.0 - accantPole - poleSize / 2.0;
                        }
                        if (segPos == SegmentPosition.LastInPath)
                        {
                            offset2 = poleSize / 2.0 + accantPole;
                        }
                    }
                }
            }

            // Returns null when the two end cuts would overlap; callers check for null.
            if (offset2 + offset1 > line.Length)
            {
                return null;
            }

            line.Extend(-offset1, -offset2);
            var horizPath = new Poly3()
            {
                Points =
                {
                    line.p1, line.p2
                }
            };

            return horizPath;
        }

        #endregion

        /// <summary>
        /// makes a copy of the given line with the same z for both points if wanted
        /// </summary>
        /// <param name="line"></param>
        /// <param name="planar"></param>
        /// <returns></returns>
        private Line3 makeCopy(Line3 line, bool planar)
        {
            var copyLine = new Line3(line);
            // Levels both ends, normally to the higher z, and to the lower z when bottom bars
            // follow the terrain in the Default layout. Example: ends at 1.0 and 1.3 become 1.3
            // and 1.3, or 1.0 and 1.0.
            if (planar)
            {
                var zOff1 = line.p1.z;
                var zOff2 = line.p2.z;

                if (bottomCrossbarFollowTerrain && frameLayout == FrameType.Default)
                {
                    if (copyLine.p1.z > copyLine.p2.z)
                    {
                        copyLine.p1.z = zOff2;
                    }
                    else
                    {
                        copyLine.p2.z = zOff1;
                    }
                }
                else if (copyLine.p1.z > copyLine.p2.z)
                {
                    copyLine.p2.z = zOff1;
                }
                else
                {
                    copyLine.p1.z = zOff2;
                }
            }

            return copyLine;
        }
        #region CopyProperties
        /// <summary>
        /// Copies the shared offset and frame layout into another grid and rebuilds its positions;
        /// spacing, count and profile keep the destination's values.
        /// </summary>
        public void CopyBaseGridPropsToOtherGrid(RailingBarGrid destination)
        {
            destination.offset.CopyValuesFrom(offset);

            destination.size.CopyValuesFrom(size);
            destination.frameSize.CopyValuesFrom(frameSize);
            destination.frameLayout = frameLayout;
            destination.withOffsetX = withOffsetX;
            destination.withOffsetY = withOffsetY;
            destination.withFastener = withFastener;
            destination.fastenerHeight = fastenerHeight;
            destination.RebuildBars();
        }

        /// <summary>
        /// Loads dialog defaults into the fields when a category is given; positions are not
        /// rebuilt here, and the method returns false in every case.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            var category = eventArgs.ConfigCategory;

            if (category != null)
            {
                distance = category.GetValue("distance", 0.10);
                fillingType = category.GetValue("fillingType", FillingType.Horizontal);
                profileType = category.GetValue("profileType", ProfileType.Bar);
                average = category.GetValue("average", true);
                frameLayout = category.GetValue(nameof(frameLayout), FrameType.Default);
                withOffsetX = category.GetValue("withOffsetPoles", false);
                withOffsetTop = category.GetValue(nameof(withOffsetTop), false);
                withFastener = category.GetValue(nameof(withFastener), false);
                withOffsetY = category.GetValue("withOffsetBottom", false);
                offset = category.GetValue("offset", new Vector3());
                objectFile = category.GetValue("objectFile", string.Empty);
                barOverhang = category.GetValue(nameof(barOverhang), new double[2]);
                withFastener = category.GetValue(nameof(withFastener), false);
                fastenerHeight = category.GetValue(nameof(fastenerHeight), 0.05);
                nodeSize = category.GetValue(nameof(nodeSize), new Vector3());
            }

            return false;
        }

        /// <summary>
        /// Writes nothing and returns false.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            return false;
        }
        #endregion

        /// <summary>
        /// Loads the bar object (from file or from the given node) and scales it to the needed size.
        /// </summary>
        /// <param name="changeCurrentScale"></param>
        /// <param name="centerLine"></param>
        /// <param name="additionalHeight"></param>
        /// <param name="stabNode"></param>
        /// <returns><c>true</c> if an object could be loaded</returns>
        public bool LoadAndScaleObject3D(bool changeCurrentScale, Line3 centerLine, double additionalHeight, ISceneNode stabNode)
        {
            // The prototype comes from ObjectFile only when no node is passed in; a passed node is
            // cloned, so scaling does not touch the caller's node.
            if (File.Exists(ObjectFile) && stabNode == null)
            {
                objectNode = (SceneNode)SceneManager.LoadSceneNode(ObjectFile);
                objectNode.HardCenterObject();
            }
            else if (stabNode != null)
            {
                objectNode = stabNode.Clone(false, false);
            }
            else
            {
                return false;
            }

            var length = centerLine.Length;
            var extends = objectNode.GetWorldExtends();
            var realHeight = GetRealHeight(additionalHeight);
            // Target height is the real height when rescaling, else the stored node height,
            // falling back to the real height when that is zero.
            var height = changeCurrentScale ? realHeight : nodeSize.z != 0.0 ? nodeSize.z : realHeight;

            // Horizontal grids in the Default layout add additionalHeight again on top of
            // GetRealHeight.
            if (!vertical && frameLayout == FrameType.Default)
            {
                height += additionalHeight;
            }

            if (changeCurrentScale)
            {
                // A uniform scale keeps proportions, fitting x to the line length when vertical
                // and z to the height otherwise. Example: a z extent of 1.0 and a height of 0.88
                // scale all three axes by 0.88.
                var scale = vertical ? length / extends.x : height / extends.z;
                nodeSize = new Vector3(extends.x * scale, extends.y * scale, extends.z * scale);
            }
            else
            {
                // Without rescaling, only a vertical node's length follows the line; the other
                // sizes keep their stored values.
                nodeSize = new Vector3(vertical ? length : nodeSize.x, nodeSize.y, nodeSize.z);
            }

            if (!useHoleCyl)
            {
                objectNode.TransformControl.ScaleBy(nodeSize.x / extends.x, nodeSize.y / extends.y, nodeSize.z / extends.z);
            }

            // nodeSize is refreshed from the node's actual extents after scaling.
            nodeSize.CopyValuesFrom(objectNode.GetWorldExtends());
            return true;
        }

        /// <summary>
        /// Builds the solids of the horizontal bars.
        /// </summary>
        /// <param name="centerLine"></param>
        /// <param name="segPos"></param>
        /// <param name="isPlanar"></param>
        /// <returns></returns>
        public SolidCollList BuildHorizontalBars(Line3 centerLine, SegmentPosition segPos, bool isPlanar)
        {
            // Sweeps the profile along the trimmed center line once per position and lifts each
            // bar to its position plus half the profile width.
            var bars = new SolidCollList();
            var halfWidth = Profile.GetBBox().Width / 2.0;

            var bottomLine = new Line3(centerLine);
            bottomLine.Translate(0, 0, RealOffset.z);

            var sweepPath = GetHorizontalSweepPath(centerLine, false, false, segPos, isPlanar);
            if (sweepPath == null)
            {
                return bars;
            }

            // Moves the path by the line's rise over its first poleSize, so on a slope the path
            // sits at the line's start height.
            var poleZ = centerLine.CreateCollinearPoint(poleSize).z;
            sweepPath.Translate(0, 0, centerLine.p1.z - poleZ);

            // barLine is clipped per bar and afterwards reset from the unclipped path ends.
            var barLine = new Line3(new Vector3(sweepPath.FirstPoint), sweepPath.LastPoint);

            foreach (var bary in barPositions)
            {
                var path = sweepPath;

                // With a terrain-following bottom, each bar line is raised to its centre and cut
                // at the sloped bottom line, and the cut line becomes a sweep path already at the
                // right height.
                if (bottomCrossbarFollowTerrain && frameLayout == FrameType.Default)
                {
                    barLine.Translate(0, 0, bary + halfWidth);
                    var intersection = barLine.IntersectionNew(bottomLine);
                    if (intersection.IsIntersectingAndOnBothElements
                        && intersection.Intersection3.GetDistanceTo(barLine.p1) < barLine.Length)
                    {
                        if (bottomLine.p1.z < barLine.p1.z)
                        {
                            barLine.p2.CopyValuesFrom(intersection.Intersection3);
                        }
                        else
                        {
                            barLine.p1.CopyValuesFrom(intersection.Intersection3);
                        }
                    }

                    path = new Poly3();
                    path.Points.Add(barLine.p1);
                    path.Points.Add(barLine.p2);

                    barLine = new Line3(new Vector3(sweepPath.FirstPoint), sweepPath.LastPoint);
                }

                var outline = new Poly3(profile.GetPoly2(true));
                var bar = new Solid();
                bar.Sweep(new Poly3(outline), path, 1, 1, 1, 1);

                // Mappings for UV mapping
                var textureMatrix = Matrix34.FromTwoPointsInvers(new Vector3(sweepPath.FirstPoint), new Vector3(sweepPath.LastPoint));
                bar.TextureMatrixInverted = textureMatrix;

                // Level bars are swept at path height and lifted afterwards; clipped bars were
                // already raised.
                if (!bottomCrossbarFollowTerrain || frameLayout != FrameType.Default)
                {
                    bar.Translate(0, 0, bary + halfWidth);
                }

                bars.Add(bar);
            }

            return bars;
        }

        /// <summary>
        /// Builds the solids of the vertical bars, the frame and the fasteners.
        /// </summary>
        /// <param name="segment"></param>
        /// <param name="props"></param>
        /// <param name="centerLine"></param>
        /// <returns></returns>
        public SolidCollList BuildVerticalBars(RailingSegment segment, BaseRailingProperties props, Line3 centerLine)
        {
            // Builds the upright bars from the filling's horizontal grid positions, then, by
            // layout, bottom and top frame rails, side posts and fasteners. The last segment of
            // the path takes priority over last-in-row.
            var segPos = segment.IsLastSegment
                ? SegmentPosition.LastInPath
                : segment.LastInRow ? SegmentPosition.LastInRow : SegmentPosition.Inside;
            var solids = new SolidCollList();
            var filling = segment.Filling;
            var realOffset = RealOffset;

            var sweepPath = GetHorizontalSweepPath(centerLine, props.PoleOffset > 0.0, false, segPos,
                props.PlaneType == PathPlaneType.Horizontal);
            if (sweepPath == null)
            {
                return solids;
            }

            if (filling.FillingType == FillingType.Grid || filling.FillingType == FillingType.Vertical)
            {
                // Top-planar panels use a level path at the higher end.
                if (props.PlaneType == PathPlaneType.FollowTerrainTopPlanar)
                {
                    if (sweepPath.FirstPoint.z > sweepPath.LastPoint.z)
                    {
                        sweepPath.LastPoint.z = sweepPath.FirstPoint.z;
                    }
                    else
                    {
                        sweepPath.FirstPoint.z = sweepPath.LastPoint.z;
                    }
                }

                // Frame side height is the segment height less the handrail (its size for the
                // Default layout, its height otherwise) and offset.y; framed layouts and Grid
                // fillings also lose the top offset.
                var height = segment.Height
                             - (props.WithHandrail
                                 ? frameLayout == FrameType.Default ? segment.Handrail.Size.z : segment.Handrail.Height
                                 : 0.0)
                             - Offset.y;

                if (frameLayout != FrameType.Default || filling.FillingType == FillingType.Grid)
                {
                    height -= offset.z;
                }

                // bottom is passed to GetRealHeight as extra height. It is the handrail's mid
                // height for Default layouts, is replaced by the vertical grid's fixed bottom
                // offset for top-planar panels, and drops by the top offset for Default Grid
                // fillings.
                var bottom = 0.0;
                if (props.WithHandrail && frameLayout == FrameType.Default)
                {
                    bottom += segment.Handrail.OffsetZ + segment.Handrail.Size.z / 2.0;
                }
                if (props.PlaneType == PathPlaneType.FollowTerrainTopPlanar)
                {
                    bottom = filling.VerticalGrid.FixedOffsetBottom;
                }
                if (frameLayout == FrameType.Default && filling.FillingType == FillingType.Grid)
                {
                    bottom -= withOffsetTop ? offset.z : 0.0;
                }

                var barHeight = GetRealHeight(bottom);

                var topLine = new Line3(sweepPath.FirstPoint, sweepPath.LastPoint);
                topLine.Translate(new Vector3(0, 0, size.y - realOffset.z));

                if (profileType != ProfileType.Load)
                {
                    // Positions are ascending, so the first one past the line length ends the
                    // loop.
                    foreach (var bary in filling.HorizontalGrid.BarPositions)
                    {
                        if (bary > centerLine.Length)
                        {
                            break;
                        }

                        // Top-planar panels make each bar reach the level top line above its
                        // centre.
                        if (props.PlaneType == PathPlaneType.FollowTerrainTopPlanar)
                        {
                            var point = centerLine.CreateCollinearPoint(realOffset.x + bary + profile.GetBBox().Width / 2.0);
                            barHeight = topLine.PerpendicularPoint(point).z - point.z;
                        }

                        var outline = new Poly3(profile.GetPoly2(true));
                        var line = new Line2(centerLine);
                        // Rotates the profile to the line direction so its sides follow the
                        // railing, then sweeps it straight up by barHeight.
                        outline.Rotate(outline.GetCenter(), Vector3.unitZ, -line.Angle);

                        var bar = new Solid();
                        bar.Sweep(new Poly3(outline), new Vector3(0, 0, barHeight), 2, 2, 2);

                        var x = realOffset.x + bary;
                        bar.Translate(centerLine.CreateCollinearPoint(x));
                        bar.Translate(0, 0, realOffset.z);

                        solids.Add(bar);
                    }
                }

                var frame = new Solid();
                var frameOutline = new Poly3(filling.Profile.GetPoly3(true));

                // A bottom rail is added for framed layouts, or Default with a non-Grid filling,
                // lifted to offset.y plus half a frame thickness.
                if (frameLayout != FrameType.Default || filling.FillingType != FillingType.Grid)
                {
                    sweepPath = GetHorizontalSweepPath(centerLine, props.PoleOffset > 0.0, true, segPos,
                        props.PlaneType == PathPlaneType.Horizontal);
                    if (sweepPath != null)
                    {
                        frame.Sweep(new Poly3(frameOutline), sweepPath, 3, 3, 3, 3);
                        frame.Translate(0, 0, offset.y + frameSize.x / 2.0);
                        solids.Add(frame);
                    }
                }

                if (frameLayout != FrameType.Default)
                {
                    // Framed layouts get a top rail below the segment top by the handrail height,
                    // the top offset, half a frame thickness and fixedOffsetBottom.
                    sweepPath = GetHorizontalSweepPath(centerLine, props.PoleOffset > 0.0, true, segPos,
                        props.PlaneType != PathPlaneType.FollowTerrain);
                    if (sweepPath != null)
                    {
                        frame = new Solid();
                        frameOutline = new Poly3(filling.Profile.GetPoly3(true));
                        frame.Sweep(new Poly3(frameOutline), sweepPath, 2, 2, 2, 2);
                        frame.Translate(0, 0,
                            segment.Height - (props.WithHandrail ? segment.Handrail.Height : 0.0) - offset.z
                            - frameSize.x / 2.0 - fixedOffsetBottom);
                        solids.Add(frame);
                    }

                    if (frameLayout == FrameType.Frame)
                    {
                        // Side posts are one profile swept up height less a frame thickness, then
                        // copied for the right side.
                        var sideOutline = new Poly3(filling.Profile.GetPoly3(true));
                        sideOutline.MoveEdgesParallel(-0.0001);
                        sideOutline.Rotate(sideOutline.GetCenter(), Vector3.unitZ, -centerLine.GetAngleTo(PlaneType.XZ));

                        var leftSide = new Solid();
                        leftSide.Sweep(new Poly3(sideOutline), new Vector3(0, 0, height - frameSize.x), 2, 2, 2);
                        leftSide.Translate(0, 0, offset.y + frameSize.x / 2.0);

                        var rightSide = new Solid(leftSide);

                        // The left post sits past the side offset, past the pole width and base
                        // offset when a pole size is set, and past half a frame thickness.
                        var leftPos = (withOffsetX ? offset.x : 0.0)
                                      + (poleSize > 0.0 ? segment.Pole.Width + segment.Pole.BaseOffset : 0.0)
                                      + frameSize.x / 2.0;
                        leftSide.Translate(centerLine.CreateCollinearPoint(leftPos));
                        solids.Add(leftSide);

                        // The right post is measured back from the line end; last-in-row segments
                        // also clear half a pole and its base offset, and the last segment a whole
                        // pole and two base offsets.
                        var rightPos = centerLine.Length - frameSize.x / 2.0 + segment.Pole.BaseOffset
                                       - (withOffsetX ? offset.x : 0.0);
                        if (segment.LastInRow && !segment.IsLastSegment)
                        {
                            rightPos -= segment.Pole.Width / 2.0 + segment.Pole.BaseOffset;
                        }
                        if (segment.IsLastSegment)
                        {
                            rightPos -= segment.Pole.Width + 2.0 * segment.Pole.BaseOffset;
                        }
                        rightSide.Translate(centerLine.CreateCollinearPoint(rightPos));
                        solids.Add(rightSide);

                        if (filling.HorizontalGrid.WithFastener)
                        {
                            // The span leaves out one pole, or two on the last segment, and is
                            // passed as x of the filling size.
                            var width = segment.IsLastSegment
                                ? segment.Width - 2.0 * segment.Pole.Width
                                : segment.Width - segment.Pole.Width;
                            var fastenerLine = new Line3(centerLine);
                            solids.AddRange(BuildFasteners(fastenerLine, segment,
                                new Vector3(width, frameSize.y, filling.HorizontalGrid.Size.y),
                                GetFastenerSolid(centerLine, segment.Pole.Width)));
                        }
                    }
                }
            }

            return solids;
        }

        /// <summary>
        /// Places the fastener solid at the four corners of the frame.
        /// </summary>
        private SolidCollList BuildFasteners(Line3 centerLine, RailingSegment segment, Vector3 fillingSize, Solid fastener)
        {
            // Returns four copies: the given fastener at the bottom left, a copy lifted four
            // sixths of the filling's usable height plus its bottom offset, and both of these
            // moved along the line to the right end.
            var filling = segment.Filling;
            var fasteners = new SolidCollList();

            var rightFastener = new Solid(fastener);
            fasteners.Add(fastener);

            fastener = new Solid(fastener);
            var height = fillingSize.z - filling.RealOffset.y - filling.RealOffset.z;
            fastener.Translate(0, 0, height / 6.0 * 4.0 + filling.RealOffset.y);
            fasteners.Add(fastener);

            // baseExcess is how much wider the pole base is than the pole, or zero when it is not
            // wider.
            var baseExcess = segment.Pole.Width < segment.Pole.BaseSize.x
                ? segment.Pole.BaseSize.x - segment.Pole.Width
                : 0.0;
            var position = centerLine.Length - filling.FastenerWidth
                           - (segment.IsLastSegment
                               ? segment.Pole.Width + segment.Pole.Width / 2.0
                               : segment.LastInRow ? baseExcess + segment.Pole.Width / 2.0 : 0.0);

            // Only the horizontal displacement from the line start is applied, so the right
            // fastener keeps the left one's height.
            var point = centerLine.CreateCollinearPoint(position);
            point.x = point.x - centerLine.p1.x;
            point.y = point.y - centerLine.p1.y;
            rightFastener.Translate(point.x, point.y, 0);
            fasteners.Add(rightFastener);

            fastener = new Solid(rightFastener);
            fastener.Translate(0, 0, height / 6.0 * 4.0 + filling.RealOffset.y);
            fasteners.Add(fastener);

            return fasteners;
        }
    }
}
