using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Describes a contour that will be used as a opening in a wall or slab.
    /// </summary>
    [Serializable]
    public class BaseOpeningContour : Path2
    {
        private double depth;
        private double distance;
        private OpeningContourDirectionType direction;

        /// <summary>
        /// Default constructor for BaseOpeningContour.
        /// </summary>
        public BaseOpeningContour()
        {
            // A new contour starts with zero depth and distance and is depth-directional until the
            // caller sets otherwise.
            depth     = 0.0;
            distance  = 0.0;
            direction = OpeningContourDirectionType.DepthDirectional;
        }

        /// <summary>
        /// Copy constructor for BaseOpeningContour.
        /// </summary>
        public BaseOpeningContour(BaseOpeningContour source)
                   :
                   base(source)
         {
            // The check comes after the base constructor has already run with the same argument,
            // so a null source may fail inside Path2 before this line is reached.
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            depth     = source.depth;
            distance  = source.distance;
            direction = source.direction;
        }

        /// <summary>
        /// Deserialization constructor for BaseOpeningContour.
        /// </summary>
        protected BaseOpeningContour(SerializationInfo info, StreamingContext context)
                   :
                   base(info, context)
        {
            // The keys read here must match those written in GetObjectData exactly; this reader
            // has no fallback, so a stream lacking any of them throws instead of using defaults.
            depth     = (double)info.GetValue("Depth", typeof(double));
            distance  = (double)info.GetValue("Distance", typeof(double));
            direction = (OpeningContourDirectionType)info.GetValue("Direction", typeof(OpeningContourDirectionType));
        }

        #region Public Properties

        /// <summary>
        /// Sets or gets the depth of the contour.
        /// </summary>
        public double Depth
        {
            get
            {
                return depth;
            }
            set
            {
                depth = value;
            }
        }

        /// <summary>
        /// Sets or gets the distance of the contour.
        /// </summary>
        public double Distance
        {
            get
            {
                return distance;
            }
            set
            {
                distance = value;
            }
        }

        /// <summary>
        /// Sets or gets the direction of the contour.
        /// </summary>
        public OpeningContourDirectionType Direction
        {
            get
            {
                return direction;
            }
            set
            {
                direction = value;
            }
        }

        #endregion

        #region Implementation of IDeepCloneable

        /// <summary>
        /// Performs a deep clone an returns a new instance of BaseOpeningContour.
        /// </summary>
        public override object Clone()
        {
            return new BaseOpeningContour(this);
        }

        #endregion

        #region Overrides of Path2

        /// <summary>
        /// Populates a SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Base data is written first so that the deserialization constructor, which also calls
            // the base first, finds both parts under their own keys.
            base.GetObjectData(info, context);

            info.AddValue("Depth", depth);
            info.AddValue("Distance", distance);
            info.AddValue("Direction", direction);
        }
        #endregion
    }

    /// <summary>
    /// Describes a contour that will be used as a opening in a wall or slab and could be filled
    /// by additional elements such as windows or doors.
    /// </summary>
    [Serializable]
    [ClassVersion(3)]
    public class BaseOpeningElementContour : Path2
    {
        #region Private Member

        /// <summary>
        /// The type of the opening element.
        /// </summary>
        private BaseOpeningObject.OpeningObjectType elementType;
        /// <summary>
        /// Thickness of the door or window.
        /// </summary>
        private double elementThickness;
        /// <summary>
        /// Offset for the wall depth.
        /// </summary>
        private double depthCorrection;
        /// <summary>
        /// Offset for the door/window height.
        /// </summary>
        private double heightCorrection;
        /// <summary>
        /// Flag for left side part existence.
        /// </summary>
        private bool sidePartLeft;
        /// <summary>
        /// Width in percent for the left side part.
        /// </summary>
        private double sidePartLeftWidth = 0.5;
        /// <summary>
        /// Flag for right side part existence.
        /// </summary>
        private bool sidePartRight;
        /// <summary>
        /// Width in percent for the right side part.
        /// </summary>
        private double sidePartRightWidth = 0.5;
        /// <summary>
        /// Predefined object representation.
        /// </summary>
        private Openings.PredefinedRepresentationType predefinedRepresentation;
        /// <summary>
        /// Original size of the parent wall.
        /// </summary>
        private Vector3 parentOrigSize = new Vector3();
        /// <summary>
        /// Offset for the window depth.
        /// </summary>
        private bool useDepthOffset;
        /// <summary>
        /// Use door or window thicknes for depth of window array.
        /// </summary>
        private bool useThickness;

        // Don't forget to increase const when adding new members !!!
        /// <summary>
        /// Current version.
        /// </summary>
        private const int dataVersion = 3;

        /// <summary>
        /// Old version.
        /// </summary>
        private readonly byte oldDataVersion = 1;
        
        #endregion

        #region Public Constructors

        /// <summary>
        /// Side part flags, the representation, the offsets and the thickness flag keep their field
        /// defaults here; both side part widths start at 0.5.
        /// </summary>
        public BaseOpeningElementContour()
        {
            elementType     = BaseOpeningObject.OpeningObjectType.SingleLeafLeftHinge;
            elementThickness = 0.0;
            depthCorrection  = 0.0;
            heightCorrection = 0.0;
        }

        public BaseOpeningElementContour(BaseOpeningElementContour source)
             :
             base(source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            elementType       = source.elementType;
            elementThickness  = source.elementThickness;
            depthCorrection   = source.depthCorrection;
            heightCorrection  = source.heightCorrection;
            // The stored version byte is carried over so that a copy writes back the same
            // "dataVersion" value as its source.
            oldDataVersion    = source.oldDataVersion;
            sidePartLeft      = source.sidePartLeft;
            sidePartLeftWidth = source.sidePartLeftWidth;
            sidePartRight     = source.sidePartRight;
            sidePartRightWidth  = source.sidePartRightWidth;
            predefinedRepresentation = source.predefinedRepresentation;
            // The size vector is copied into a new instance so that changing the copy's parent
            // size does not change the source.
            parentOrigSize    = new Vector3(source.parentOrigSize);
            useDepthOffset    = source.useDepthOffset;
            useThickness      = source.useThickness;
        }

        /// <summary>
        /// Deserialization constructor for OpeningElementContour.
        /// </summary>
        protected BaseOpeningElementContour(SerializationInfo info, StreamingContext context)
                   :
                   base(info, context)
        {
            // Entries are matched by name in any order; a key that is absent leaves its field at
            // the initializer or default value, which lets streams written before a member existed
            // still load.
            try
            {
                foreach (SerializationEntry entry in info)
                {
                    switch (entry.Name)
                    {
                        case "ElementType":
                            elementType = (BaseOpeningObject.OpeningObjectType)info.GetValue(entry.Name, typeof(BaseOpeningObject.OpeningObjectType));
                            break;
                        case "ElementThickness":
                            elementThickness = info.GetDouble(entry.Name);
                            break;
                        case "DepthCorrection":
                            depthCorrection = info.GetDouble(entry.Name);
                            break;
                        // This restores the version byte that was written with the stream, not the
                        // dataVersion constant.
                        case "dataVersion":
                            oldDataVersion = info.GetByte(entry.Name);
                            break;
                        // !!! BaseOpeningElementContour 1 >>>
                        case "sidePartLeft":
                            sidePartLeft = info.GetBoolean(entry.Name);
                            break;
                        case "sidePartLeftWidth":
                            sidePartLeftWidth = info.GetDouble(entry.Name);
                            break;
                        case "sidePartRight":
                            sidePartRight = info.GetBoolean(entry.Name);
                            break;
                        case "sidePartRightWidth":
                            sidePartRightWidth = info.GetDouble(entry.Name);
                            break;
                        // !!! BaseOpeningElementContour 1 <<<
                        // !!! BaseOpeningElementContour 2 >>>
                        case "predefinedRepresentation":
                            // The representation is stored as an int, so renumbering the enum
                            // members would change what older files load as.
                            predefinedRepresentation = (Openings.PredefinedRepresentationType)info.GetInt32(entry.Name);
                            break;
                        // Both spellings load into the same field; only "HeightCorrection" is
                        // written back, so a load followed by a save leaves one key.
                        case "heightCorrection":
                        case "HeightCorrection":
                            heightCorrection = info.GetDouble(entry.Name);
                            break;
                        // !!! BaseOpeningElementContour 2 <<<
                        // !!! BaseOpeningElementContour 3 >>>
                        case "parentOrigSize":
                            parentOrigSize = (Vector3)info.GetValue(entry.Name, typeof(Vector3));
                            break;
                        // !!! BaseOpeningElementContour 3 <<<
                        case "depthOffset":
                            useDepthOffset = info.GetBoolean(entry.Name);
                            break;
                        case "useThickness":
                            useThickness = info.GetBoolean(entry.Name);
                            break;
                    }
                }
            }
            catch (SerializationException e)
            {
                // A serialization error is logged and swallowed, so fields read before it keep
                // their loaded values and the rest keep their defaults.
                Logging.Log(this, e);
            }
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Sets or gets the element type.
        /// </summary>
        /// <value>The element type.</value>
        public BaseOpeningObject.OpeningObjectType ElementType
        {
            get
            {
                return elementType;
            }
            set
            {
                elementType = value;
            }
        }

        /// <summary>
        /// Sets or gets the element thickness.
        /// </summary>
        /// <value>The element thickness.</value>
        public double ElementThickness
        {
            get
            {
                return elementThickness;
            }
            set
            {
                elementThickness = value;
            }
        }

        /// <summary>
        /// Sets or gets the depth correction.
        /// </summary>
        /// <value>The depth correction.</value>
        public double DepthCorrection
        {
            get
            {
                return depthCorrection;
            }
            set
            {
                depthCorrection = value;
            }
        }

        /// <summary>
        /// Sets or gets the height correction.
        /// </summary>
        /// <value>The height correction.</value>
        public double HeightCorrection
        {
            get
            {
                return heightCorrection;
            }
            set
            {
                heightCorrection = value;
            }
        }

        /// <summary>
        /// Sets or gets the flag for existence of left side part.
        /// </summary>
        /// <value>True left side part is exists.</value>
        public bool SidePartLeft
        {
            get
            {
                return sidePartLeft;
            }
            set
            {
                sidePartLeft = value;
            }
        }
        /// <summary>
        /// Sets or gets the width for left side part in percent.
        /// </summary>
        /// <value>Width for left side part in percent.</value>
        public double SidePartLeftWidth
        {
            get
            {
                return sidePartLeftWidth;
            }
            set
            {
                sidePartLeftWidth = value;
            }
        }

        /// <summary>
        /// Sets or gets the flag for existence of right side part.
        /// </summary>
        /// <value>True right side part is exists.</value>
        public bool SidePartRight
        {
            get
            {
                return sidePartRight;
            }
            set
            {
                sidePartRight = value;
            }
        }
        /// <summary>
        /// Sets or gets the width for right side part in percent.
        /// </summary>
        /// <value>Width for right side part in percent.</value>
        public double SidePartRightWidth
        {
            get
            {
                return sidePartRightWidth;
            }
            set
            {
                sidePartRightWidth = value;
            }
        }

        /// <summary>
        /// Sets or gets the predefined representation.
        /// </summary>
        /// <value>The predefined representation.</value>
        public Openings.PredefinedRepresentationType PredefinedRepresentation
        {
            get
            {
                return predefinedRepresentation;
            }
            set
            {
                predefinedRepresentation = value;
            }
        }
        
        /// <summary>
        /// Sets or gets the parent original size.
        /// </summary>
        /// <value>The parent original size.</value>
        public Vector3 ParentOrigSize
        {
            get
            {
                return parentOrigSize;
            }
            set
            {
                parentOrigSize = value;
                // The box width and height are divided by the new parent size; a zero x or y in
                // that size gives an infinite or NaN ratio, not an exception.
                BBox2 bbox = GetPolygon().GetBBox();
                Vector2 dia = new Vector2(bbox.Width / parentOrigSize.x, bbox.Height / parentOrigSize.y);
            }
        }

        /// <summary>
        /// Sets or gets the flag for depth offset.
        /// </summary>
        /// <value>True for depth offset</value>
        public bool IsOutside
        {
            get
            {
                return useDepthOffset;
            }
            set
            {
                useDepthOffset = value;
            }
        }

        /// <summary>
        /// Sets or gets the flag for using opening thickness.
        /// </summary>
        /// <value>True for taking opening thickness</value>
        public bool UseThickness
        {
            get
            {
                return useThickness;
            }
            set
            {
                useThickness = value;
            }
        }
        #endregion

        #region Implementation of IDeepCloneable

        /// <summary>
        /// Performs a deep clone an returns a new instance of OpeningElementContour.
        /// </summary>
        public override object Clone()
        {
            return new BaseOpeningElementContour(this);
        }

        #endregion

        #region Overrides of Path2

        /// <summary>
        /// Populates a SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            // Every key here needs a matching case in the deserialization constructor, or the
            // value is written but never read back.
            info.AddValue("ElementType", elementType);
            info.AddValue("ElementThickness", elementThickness);
            info.AddValue("DepthCorrection", depthCorrection);
            info.AddValue("dataVersion", oldDataVersion);
            // !!! BaseOpeningElementContour 1 >>>
            info.AddValue("sidePartLeft", sidePartLeft);
            info.AddValue("sidePartLeftWidth", sidePartLeftWidth);
            info.AddValue("sidePartRight", sidePartRight);
            info.AddValue("sidePartRightWidth", sidePartRightWidth);
            // !!! BaseOpeningElementContour 1 <<<
            // !!! BaseOpeningElementContour 2 >>>
            info.AddValue("predefinedRepresentation", (int)predefinedRepresentation);
            // Written with the capitalised key, which the reader accepts together with the
            // lower-case spelling.
            info.AddValue("HeightCorrection", heightCorrection);
            // !!! BaseOpeningElementContour 2 <<<
            // !!! BaseOpeningElementContour 3 >>>
            info.AddValue("parentOrigSize", parentOrigSize);
            info.AddValue("depthOffset", useDepthOffset);
            info.AddValue("useThickness", useThickness);
        }
        #endregion
    }
}
