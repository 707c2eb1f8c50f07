using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CySolid;

namespace Torvolio.CaltaRa.Elements.Railing
{
    /// <summary>
    /// Describes the filling of the railing.
    /// </summary>
    [Serializable]
    public class SolidFilling : ICopyable<SolidFilling>, ICloneable, ISerializable, ICyDialogDefaultsProvider
    {
        # region private fields

        /// <summary>
        /// Read, copied and serialized but not changed by the Depth property, which works on
        /// size.y; the fastener path offset in GetFastenerSolid and the Y translation use this
        /// field.
        /// </summary>
        private double depth;

        private string file;

        private SolidFillingType fillingType;

        /// <summary>
        /// Default gap of 0.05 on each axis between the origin and the filling.
        /// </summary>
        private Vector3 offset = new Vector3(0.05, 0.05, 0.05);

        private Vector3 size;

        private FrameType frameLayout;

        private Vector2 frameSize;

        /// <summary>
        /// Used only when FrameLayout is Frame; the FrameOffset getter returns zero for any other
        /// layout.
        /// </summary>
        private Vector3 frameOffset = new Vector3(0.02, 0.02, 0.02);

        /// <summary>
        /// Constructor defaults; ReadDefaults uses the same values for its missing keys.
        /// </summary>
        private FastenerType fastenerLayout = FastenerType.Vertical;

        private bool bottomCrossbarFollowTerrain;

        private bool withFastener;

        private double fastenerHeight = 0.05;

        private double fillingHeight;

        private string texture;

        private bool fillingFromTexture;

        #endregion

        #region c'tor

        /// <summary>
        /// Copy constructor; a null source throws on the call.
        /// </summary>
        public SolidFilling(SolidFilling source)
        {
            source.CopyValuesTo(this);
        }

        // we need a special constructor for cloning (serializing an object into itself is not possible)
        private SolidFilling(SerializationInfo info, StreamingContext context)
        {
            //to prepare for future changes here (removal and moves of fields), I will no longer
            //invoke the default constructor, but use the GetValue method of ObjectHandle with exception handling

            var enumerator = info.GetEnumerator();
            while (enumerator.MoveNext())
            {
                switch (enumerator.Name)
                {
                    case "depth":
                        {
                            depth = info.GetDouble(enumerator.Name);
                            break;
                        }
                    case "fillingType":
                        {
                            fillingType = (SolidFillingType)info.GetInt32(enumerator.Name);
                            break;
                        }
                    case "size":
                        {
                            size = (Vector3)info.GetValue(enumerator.Name, typeof(Vector3));
                            break;
                        }
                    case "file":
                        {
                            file = info.GetString(enumerator.Name);
                            break;
                        }
                    case "offset":
                        {
                            offset = (Vector3)info.GetValue(enumerator.Name, typeof(Vector3));
                            break;
                        }
                    case "frameOffset":
                        {
                            frameOffset = (Vector3)info.GetValue(enumerator.Name, typeof(Vector3));
                            break;
                        }
                    case "frameSize":
                        {
                            frameSize = (Vector2)info.GetValue(enumerator.Name, typeof(Vector2));
                            break;
                        }
                    case "withFastener":
                        {
                            withFastener = info.GetBoolean(enumerator.Name);
                            break;
                        }
                    case "fastenerLayout":
                        {
                            fastenerLayout = (FastenerType)info.GetInt32(enumerator.Name);
                            break;
                        }
                    // GetObjectData stores frameLayout as the enum itself, not as an int, so
                    // GetInt32 relies on the SerializationInfo converting it.
                    case "frameLayout":
                        {
                            frameLayout = (FrameType)info.GetInt32(enumerator.Name);
                            break;
                        }
                    case "fastenerHeight":
                        {
                            fastenerHeight = info.GetDouble(enumerator.Name);
                            break;
                        }
                    case "fillingHeight":
                        {
                            fillingHeight = info.GetDouble(enumerator.Name);
                            break;
                        }
                    case "texture":
                        {
                            texture = info.GetString(enumerator.Name);
                            break;
                        }
                    case "fillingFromTexture":
                        {
                            fillingFromTexture = info.GetBoolean(enumerator.Name);
                            break;
                        }
                    case "bottomCrossbarFollowTerrain":
                        {
                            bottomCrossbarFollowTerrain = info.GetBoolean(enumerator.Name);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Both vectors are copied, so later changes to the caller's vectors do not reach this
        /// filling. Depth (the depth field) starts at 0.
        /// </summary>
        public SolidFilling(Vector3 size, Vector2 frameSize)
        {
            this.frameSize = new Vector2(frameSize);
            this.size = new Vector3(size);
        }

        #endregion

        #region properties

        /// <summary>
        /// Gets or sets the depth of the filling.
        /// </summary>
        public double Depth
        {
            // Depth is size.y; setting it changes Size in place and does not touch the depth
            // field.
            get
            {
                return size.y;
            }
            set
            {
                size.y = value;
            }
        }

        /// <summary>
        /// Gets or sets the file which should be used when filling type is <see cref="SolidFillingType.Polygon"/>.
        /// </summary>
        public string File
        {
            get
            {
                return file;
            }
            set
            {
                file = value;
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="SolidFillingType"/>.
        /// </summary>
        /// <value>
        /// The type of the filling.
        /// </value>
        public SolidFillingType FillingType
        {
            get
            {
                return fillingType;
            }
            set
            {
                fillingType = value;
            }
        }

        /// <summary>
        /// Gets the <see cref="Vector3"></see>that describes the offset between origin point and the solid filling.
        /// <para>When <see cref="FrameLayout"/> is set to '<see cref="FrameType.Frame"/>', the saved offset set
        /// corresponds to the edge of the filling and framing.</para>
        /// </summary>
        /// <value>
        /// The <see cref="Vector3"></see>.
        /// </value>
        public Vector3 Offset
        {
            get
            {
                return offset;
            }
        }

        /// <summary>
        /// Gets the <see cref="Vector3"></see> that describes the size of the solid filling.
        /// </summary>
        /// <value>
        /// The <see cref="Vector3"></see>.
        /// </value>
        public Vector3 Size
        {
            get
            {
                return size;
            }
        }

        /// <summary>
        /// Gets or sets the type of the filling layout.
        /// </summary>
        /// <value>
        /// The type of the filling layout.
        /// </value>
        public FrameType FrameLayout
        {
            get
            {
                return frameLayout;
            }
            set
            {
                frameLayout = value;
            }
        }

        /// <summary>
        /// Gets or sets the size of the frame.
        /// </summary>
        /// <value>
        /// The size of the frame.
        /// </value>
        public Vector2 FrameSize
        {
            get
            {
                return frameSize;
            }
            set
            {
                frameSize = value;
            }
        }

        /// <summary>
        /// Gets or sets the frame offset, which describes the length between the left/right edge and the frame.
        /// </summary>
        /// <value>
        /// The frame offset.
        /// </value>
        public Vector3 FrameOffset
        {
            get
            {
                // Any layout other than Frame reports zero offset, but the stored value is kept
                // and still copied and serialized.
                if (frameLayout != FrameType.Frame)
                    return Vector3.zeroVector;
                return frameOffset;
            }
            set
            {
                frameOffset = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of the fastener layout.
        /// </summary>
        /// <value>
        /// The type of the fastener layout.
        /// </value>
        public FastenerType FastenerLayout
        {
            get
            {
                // FastenerLayout reads as None when there is no frame, even if another layout is
                // stored.
                if (frameLayout == FrameType.None)
                    return FastenerType.None;
                return fastenerLayout;
            }
            set
            {
                fastenerLayout = value;
            }
        }

        /// <summary>
        /// Gets or sets the height of the fasteners respectively the frame of the filling.
        /// <para>Translation of the frame and/or fastener results always to: frameOffset.z/2 + fastenerHeight/2 + fillingHeight/2 
        /// (when the fastener is used as bottom crossbar/ the fastener is follow the terrain)
        /// or bottomTranslation + fillingHeight/2 (when the fastener is used as a middle crossbar).</para>
        /// </summary>
        /// <value>
        /// The height of the fastener.
        /// </value>
        public double FastenerHeight
        {
            get
            {
                return fastenerHeight;
            }
            set
            {
                fastenerHeight = value;
            }
        }

        /// <summary>
        /// Gets or sets the height of the filling.
        /// </summary>
        /// <value>
        /// The height of the filling.
        /// </value>
        public double FillingHeight
        {
            // The getter recomputes and overwrites the stored field, so a value set through the
            // setter lasts only until the next read. Example with a frame: size.z 1.0, frameSize.x
            // 0.05, frameOffset.y 0.02, frameOffset.z 0.02 gives 1.0 - 0.10 - 0.04 = 0.86. Without
            // a frame: size.z 1.0 and offsets 0.05 / 0.05 give 0.90.
            get
            {
                if (frameLayout == FrameType.Frame)
                    fillingHeight = size.z - frameSize.x * 2 -   frameOffset.y - frameOffset.z;
                else
                    fillingHeight = size.z - (offset.z + offset.y);
                return fillingHeight;
            }
            set
            {
                fillingHeight = value;
            }
        }

        /// <summary>
        /// Gets the real offset relative of the edge of the filling (depends to <see cref="FrameLayout"/>). 
        /// </summary>
        /// <value>
        /// The real offset.
        /// </value>
        public Vector3 RealOffset
        {
            get
            {
                // Only X is set; Y and Z stay at the default of a new Vector3. With a frame, half
                // the frame width is added, e.g. offset.x 0.05 + 0.05/2 = 0.075.
                var realOffset = new Vector3();
                // set relative x offset
                realOffset.x = offset.x;
                if (frameLayout == FrameType.Frame)
                    realOffset.x += frameSize.x/2.0;
                return realOffset;
            }
        }

        /// <summary>
        /// Gets or sets the texture which should be used, when filling type is '<see cref="SolidFillingType.Polygon"/>'.
        /// </summary>
        /// <value>
        /// The texture.
        /// </value>
        public string Texture
        {
            get
            {
                return texture;
            }
            set
            {
                // Stored relative to the default image paths when that works, so a texture under
                // those paths is saved as a relative path; otherwise the value is kept as given.
                var relPath = IOManager.IORegistry[CyFileType.Image].DefaultPaths.GetRelativePath(value);
                if (relPath != null)
                    texture = relPath;
                else
                    texture = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the filling should be filled from the texture.
        /// </summary>
        /// <value>
        /// <c>true</c> if [filling from texture]; otherwise, <c>false</c>.
        /// </value>
        public bool FillingFromTexture
        {
            get
            {
                return fillingFromTexture;
            }
            set
            {
                fillingFromTexture = value;
            }
        }

        /// <summary>
        /// Set only as a side effect of GetFastenerSolid; it stays 0 until that method has run.
        /// </summary>
        public double FastenerWidth { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether the bottom crossbar follows the terrain.
        /// </summary>
        public bool BottomCrossbarFollowTerrain
        {
            get
            {
                return bottomCrossbarFollowTerrain;
            }
            set
            {
                bottomCrossbarFollowTerrain = value;
            }
        }

        #endregion
        #region copy methods

        public void CopyValuesTo(SolidFilling destination)
        {
            CopyValues(destination);
        }

        public void CopyValuesFrom(SolidFilling source)
        {
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// frameOffset and offset are copied in place, so this needs the destination's vectors to
        /// be non-null. A null source size leaves the destination size as it is.
        /// </summary>
        private void CopyValues(SolidFilling destination)
        {
            destination.depth = depth;

            destination.file = file;

            destination.fillingType = fillingType;

            destination.frameLayout = frameLayout;

            destination.frameOffset.CopyValuesFrom(frameOffset);

            destination.fastenerLayout = fastenerLayout;

            destination.withFastener = withFastener;

            destination.fastenerHeight = fastenerHeight;

            if (destination.frameSize == null)
                destination.frameSize = new Vector2(frameSize);
            else
                destination.frameSize.CopyValuesFrom(frameSize);

            destination.offset.CopyValuesFrom(offset);

            if (size != null)
            {
                if (destination.size == null)
                    destination.size = new Vector3(size);
                else
                    destination.size.CopyValuesFrom(size);
            }

            destination.fillingHeight = fillingHeight;

            destination.texture = texture;

            destination.fillingFromTexture = fillingFromTexture;

            destination.bottomCrossbarFollowTerrain = bottomCrossbarFollowTerrain;
        }

        #endregion

        #region interface implementations

        #region ICloneable implementation

        /// <summary>
        /// Deep copy through the copy constructor, so vectors are not shared with the clone.
        /// </summary>
        public object Clone()
        {
            return new SolidFilling(this);
        }

        #endregion

        #region ISerializable implementation

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("depth", depth);
            info.AddValue("file", file);
            info.AddValue("fillingType", (int)fillingType);
            info.AddValue("size", size);
            info.AddValue("offset", offset);
            info.AddValue("frameLayout", frameLayout);
            info.AddValue("frameSize", frameSize);
            info.AddValue("frameOffset", frameOffset);
            info.AddValue("fastenerLayout", (int)fastenerLayout);
            info.AddValue("withFastener", withFastener);
            info.AddValue("fastenerHeight", fastenerHeight);
            info.AddValue("fillingHeight", fillingHeight);
            info.AddValue("texture", texture);
            info.AddValue("fillingFromTexture", fillingFromTexture);
            info.AddValue("bottomCrossbarFollowTerrain", bottomCrossbarFollowTerrain);
        }

        #endregion

        #region public methods

        /// <summary>
        /// Creates a <see cref="Poly3"></see> by using the given center line and the given dimensions.
        /// </summary>
        /// <param name="centerLine">The center line, which is equals to the length of the railing.</param>
        /// <returns></returns>
        public Poly3 GetPoly3(Line3 centerLine)
        {
            // create mesh polygon
            var result = new Poly3();

            // Same height rule as the FillingHeight getter, worked out again here without storing
            // it. The two end insets are equal and apply whenever there is any frame layout.
            var height = size.z;
            var innerTranslation = frameLayout != FrameType.None ? offset.x : 0.0;
            var innerTranslation2 = frameLayout != FrameType.None ? offset.x : 0.0;
            if (frameLayout == FrameType.Frame)
            {
                //translation of filling = frameSize + offsetBetweenFilling&Frame + framelayout
                height -= frameSize.x*2 + frameOffset.y + frameOffset.z;
                
            }
            else
            {
                height -= (offset.z+offset.y);
            }

            var inner = new Line2(centerLine);

            // Negative values shorten the center line by offset.x at each end; the panel then goes
            // up from the shortened line as a parallel at the filling height.
            inner.Extend(-innerTranslation, -innerTranslation2);
            var outer = inner.CreateParallel(height);

            // All four corners use the start point's Z, so the outline is flat in the plane of
            // that Z.
            result.Points.Add(new Vector3(inner.p1.x, inner.p1.y, centerLine.p1.z));
            result.Points.Add(new Vector3(inner.p2.x, inner.p2.y, centerLine.p1.z));
            result.Points.Add(new Vector3(outer.p2.x, outer.p2.y, centerLine.p1.z));
            result.Points.Add(new Vector3(outer.p1.x, outer.p1.y, centerLine.p1.z));
            result.Closed = true;

            return result;
        }

        /// <summary>
        /// Creates a <see cref="Solid"></see> which is a fastener of the railing by using the given center line and the given dimensions.
        /// </summary>
        /// <param name="centerLine">The center line, the center line, which is equals to the length of the railing.</param>
        /// <param name="poleWidth">Width of the pole (needed for calculation of the filling's length).</param>
        /// <param name="baseOffset">The base offset needed for the <see cref="HandrailSolidFillingList" /> (needed for calculation of the filling's length).</param>
        /// <param name="bottom">if set to <c>true</c> [the solid should be used as bottom crossbar].</param>
        /// <returns></returns>
        public Solid GetFastenerSolid(Line3 centerLine, double poleWidth, double baseOffset,
                                             bool bottom, bool isBottom = false)
        {
            // bottom picks where the fastener sits: one sixth of the filling height above the base
            // when true, five sixths when false. isBottom is not used.
            var profile = new Poly3();
            var innerTranslation = new Line2(centerLine);
            var result = new Solid();
            // Length from the pole: offset.x + (poleWidth - 2*baseOffset)/2 + half the frame width
            // (or 0.02 with no frame). Example: 0.05 + (0.06 - 0.02)/2 + 0.025 = 0.095.
            var length = offset.x;
            length += (poleWidth - 2 * baseOffset) / 2.0;
            length += (frameLayout == FrameType.Frame) ? frameSize.x / 2 : 0.02;
            innerTranslation.Extend(-poleWidth / 2.0, 0);
            innerTranslation.p2 = innerTranslation.CreateCollinearPoint(length);
            innerTranslation = innerTranslation.CreateParallel(-depth / 2.0);
            // Reading FillingHeight also overwrites the stored fillingHeight.
            var height = FillingHeight;

            var translateZ = centerLine.p1.z;

            // Base of the filling: the lower frame offset plus half the frame width with a frame,
            // else offset.y. The fastener is then centered on its own height.
            translateZ += frameLayout == FrameType.Frame ? (frameOffset.y + frameSize.x / 2.0) : offset.y;

            if (bottom)
                translateZ += height / 6.0;
            else
                translateZ += 5.0 * height / 6.0;

            translateZ += fastenerHeight / 2.0;

            // Profile is fastenerHeight by size.y (the Depth), centered on the path in Y.
            profile.Points.Add(new Vector3(fastenerHeight, -size.y / 2.0, 0));
            profile.Points.Add(new Vector3(fastenerHeight, size.y / 2.0, 0));
            profile.Points.Add(new Vector3(0, size.y / 2.0, 0));
            profile.Points.Add(new Vector3(0, -size.y / 2.0, 0));
            profile.Closed = true;

            // The path's length is stored so callers can read the fastener width after building
            // it.
            FastenerWidth = innerTranslation.Length;
            var path = new Poly3(new Vector3List
                                                    {
                                                        new Vector3(innerTranslation.p1), new Vector3(innerTranslation.p2)
                                                    });

            result.Sweep(profile, path, 6, 6, 6, 6);
            result.Translate(0, 0, translateZ);

            return result;
        }

        /// <summary>
        /// Gets the inner translation of the filling.
        /// <para>innerTranslation is always equals to offset.</para>
        /// </summary>
        /// <param name="type">The type.</param>
        /// <returns></returns>
        public double GetTranslation(AxisType type = AxisType.Z)
        {
            // X is offset.x only when there is a frame layout. Y is half of the depth field. Z is
            // the base of the filling; with a frame it adds the whole frame width, unlike the half
            // width used in GetFastenerSolid.
            var result = 0.0;

            switch (type)
            {
                case AxisType.X:
                    result = FrameLayout == FrameType.None ? 0 : offset.x;
                    break;
                case AxisType.Y:
                    result = depth/2.0;
                    break;
                case AxisType.Z:
                    if (frameLayout == FrameType.Frame)
                        result = frameSize.x + frameOffset.y;
                    else
                        result = offset.y;
                   
                    break;
            }

            return result;
        }

        #endregion

        #endregion

        #region Implementation of ICyDialogDefaultsProvider

        /// <summary>
        /// Reads the default values from the Application.Preferences. It is up to the implementing
        ///             class to decide which values should be stored in the config category.
        /// </summary>
        /// <param name="eventArgs">The <see cref="CyDialogDefaultsEventArgs"/> instance containing the event data.</param>
        /// <returns>
        ///   <c>true</c> if defaults were successfully read; otherwise, <c>false</c>.
        /// </returns>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Returns false and leaves all fields alone when there is no config category. Size,
            // frameSize, texture and the two flags are not read.
            var category = eventArgs.ConfigCategory;
            if (category != null)
            {
                depth = category.GetValue<double>("depth", 0.01);
                file = category.GetValue<string>("file", string.Empty);
                fillingType = category.GetValue<SolidFillingType>("fillingType", SolidFillingType.Rectangle);
                offset = category.GetValue<Vector3>("offset", new Vector3());
                // Read under the same key name as the field, like the other values.
                frameLayout = category.GetValue<FrameType>("frameLayout", FrameType.Default);
                frameOffset = category.GetValue<Vector3>("frameOffset", new Vector3());
                withFastener = category.GetValue<bool>("withFastener", false);
                fastenerLayout = category.GetValue<FastenerType>("fastenerLayout", FastenerType.Vertical);
                fastenerHeight = category.GetValue<double>("fastenerHeight", 0.05);

                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// Writes the defaults to the Application.Preferences. It is up to the implementing
        ///             class to decide which values should be stored in the config category.
        /// </summary>
        /// <param name="eventArgs">The <see cref="CyDialogDefaultsEventArgs"/> instance containing the event data.</param>
        /// <returns>
        ///   <c>true</c> if defaults were successfully written; otherwise, <c>false</c>.
        /// </returns>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            //currently unused
            return false;
        }

        #endregion
    }
}
