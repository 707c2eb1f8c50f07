/*
 * Holds the settings shared by opening objects (object file, width, height, parapet height, hinge
 * side and floor offset) and moves them between copies of the object, dialog data, a configuration
 * category of defaults and serialized streams. CopyFieldsTo is the one field-by-field copy, used
 * by both the copy constructor and CopyValuesTo. The serialization constructor and GetObjectData
 * must read and write the same seven keys, and ReadDefaults and WriteDefaults use those same names
 * as option keys. A static helper also shifts nearly horizontal polygon edges that run towards
 * decreasing x by a given offset.
 */
using System;
using System.Runtime.Serialization;
using System.Text;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Openings
{
    [Serializable]
    public abstract class OpeningObjectProperties : AECProperties, ICyDialogDefaultsProvider
    {
        #region COnstructors/Destructor

        /// <summary>
        /// New instances start at 1 by 1 with a parapet height of 0.9, leftHinge false, the auto
        /// floor offset flag on and an explicit floor offset of 0.
        /// </summary>
        public OpeningObjectProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
        {
            objectFile = DefaultObjectFile;

            width = 1;
            height = 1;
            parapetHeight = 0.9;
            leftHinge = false;

            autoElementFloorOffset = true;
            elementFloorOffset = 0;
        }

        public OpeningObjectProperties(OpeningObjectProperties source) : base(source)
        {
            // The null check comes first because CopyFieldsTo reads every field of source.
            if (source == null) throw new BaseArgumentNullException("source");

            source.CopyFieldsTo(this);
        }

        /// <summary>
        /// Reads the seven keys written by GetObjectData. SerializationInfo.GetValue throws when a
        /// key is absent, so data lacking any of them cannot be loaded.
        /// </summary>
        protected OpeningObjectProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            objectFile        = (string)info.GetValue("ObjectFile", typeof(string));
            
            width             = (double)info.GetValue("Width",        typeof(double));
            height            = (double)info.GetValue("Height",       typeof(double));
            parapetHeight     = (double)info.GetValue("ParapetHeight",typeof(double));
            leftHinge         = (bool)info.GetValue("LeftHinge",      typeof(bool));

            autoElementFloorOffset = (bool)info.GetValue("AutoElementFloorOffset",  typeof(bool));
            elementFloorOffset     = (double)info.GetValue("ElementFloorOffset",    typeof(double));
        }

        #endregion

        #region Methods

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null) throw new BaseArgumentNullException("destination");
            // Copying onto itself does nothing, and this early return also skips the base copy.
            if (destination == this) return;

            OpeningObjectProperties props = destination as OpeningObjectProperties;
            // The type check runs before base.CopyValuesTo, so a destination of the wrong type is
            // left untouched when the exception is thrown.
            if (props == null) throw new BaseArgumentException("Parameter has not type 'OpeningObjectProperties'.", "destination");
            
            base.CopyValuesTo(destination);

            CopyFieldsTo(props);
        }

        #region ICyDialogDefaultsProvider Members

        /// <summary>
        /// Overwrites only fields whose option exists and holds a non-null value, so the others
        /// keep their current values, such as the constructor defaults. Returns false with no
        /// change when there is no category, and true otherwise, even if no option matched. Each
        /// cast unboxes, so the stored value must have exactly that type: a Width held as a boxed
        /// int 1 would make the (double) cast throw.
        /// </summary>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory cat = eventArgs.ConfigCategory;
            if (cat == null) return false;

            CyConfigOption opt;

            opt = cat.Options["ObjectFile"];
            if (opt != null && opt.Value != null)
                objectFile = (string)opt.Value;

            opt = cat.Options["Width"];
            if (opt != null && opt.Value != null)
                width = (double)opt.Value;

            opt = cat.Options["Height"];
            if (opt != null && opt.Value != null)
                height = (double)opt.Value;
            
            opt = cat.Options["ParapetHeight"];
            if (opt != null && opt.Value != null)
                parapetHeight = (double)opt.Value;
            
            opt = cat.Options["LeftHinge"];
            if (opt != null && opt.Value != null)
                leftHinge = (bool)opt.Value;

            opt = cat.Options["AutoElementFloorOffset"];
            if (opt != null && opt.Value != null)
                autoElementFloorOffset = (bool)opt.Value;

            opt = cat.Options["ElementFloorOffset"];
            if (opt != null && opt.Value != null)
                elementFloorOffset = (double)opt.Value;

            return true;
        }
        
        /// <summary>
        /// Uses the same keys as ReadDefaults, so writing and then reading restores the same seven
        /// values. Returns false when there is no category, and otherwise returns the result of
        /// persisting the configuration that owns the category.
        /// </summary>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory cat = eventArgs.ConfigCategory;
            if (cat == null) return false;

            CyConfigOption opt;

            // The second indexer argument is true here but absent in ReadDefaults. A null result
            // still just skips that field.
            opt = cat.Options["ObjectFile", true];
            if (opt != null)
                opt.Value = objectFile;

            opt = cat.Options["Width", true];
            if (opt != null)
                opt.Value = width;

            opt = cat.Options["Height", true];
            if (opt != null)
                opt.Value = height;
            
            opt = cat.Options["ParapetHeight", true];
            if (opt != null)
                opt.Value = parapetHeight;
            
            opt = cat.Options["LeftHinge", true];
            if (opt != null)
                opt.Value = leftHinge;

            opt = cat.Options["AutoElementFloorOffset", true];
            if (opt != null)
                opt.Value = autoElementFloorOffset;

            opt = cat.Options["ElementFloorOffset", true];
            if (opt != null)
                opt.Value = elementFloorOffset;

            // All options are set before the single persist call. The cast requires the category
            // to be a CyConfigBase.
            return ((CyConfigBase)cat).Configuration.PersistChanges();
        }

        #endregion

        /// <summary>
        /// The base data is written first, then the same keys the serialization constructor reads
        /// back.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("ObjectFile",     objectFile);
            
            info.AddValue("Width",          width);
            info.AddValue("Height",         height);
            info.AddValue("ParapetHeight",  parapetHeight);
            info.AddValue("LeftHinge",      leftHinge);

            info.AddValue("AutoElementFloorOffset",   autoElementFloorOffset);
            info.AddValue("ElementFloorOffset",       elementFloorOffset);
        }

        #endregion

        #region Properties

        public abstract string ObjectFile
        {
            get;
            set;
        }

        internal virtual string DefaultObjectFile
        {
            // Yields a backslash-separated path whose first segment is "*" and whose second is the
            // resource text.
            get { return string.Format(@"*\{0}", ResourceHelper.GetString("filDefaultOpeningObject")); }
        }

        [AssignableProperty(typeof(ResourceHelper), "strWidth"      , AssignablePropertyType.Geometry)]
        public double Width
        {
            get { return width; }
            set { width = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strHeight"     , AssignablePropertyType.Geometry)]
        public double Height
        {
            get { return height; }
            set { height = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strParapetHeight", AssignablePropertyType.Geometry)]
        public double ParapetHeight
        {
            get { return parapetHeight; }
            set { parapetHeight = value; }
        }

        /// <summary>
        /// True when there is no BaseOpening parent or no contour, or when the contour type is one
        /// of the two listed. Any other contour type gives false. The result does not depend on
        /// leftHinge.
        /// </summary>
        public bool ChoosableHinge
        {
            get
            {
                BaseOpening baseOpening = Parent as BaseOpening;

                return (baseOpening==null || 
                        baseOpening.ElementContour==null || 
                        baseOpening.ElementContour.ElementType == BaseOpeningObject.OpeningObjectType.OpeningSingleLock ||
                        baseOpening.ElementContour.ElementType == BaseOpeningObject.OpeningObjectType.SingleLeafRightHinge
                        );
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strLeftHinge"  , AssignablePropertyType.Geometry)]
        public bool LeftHinge
        {
            get { return leftHinge; }
            set { leftHinge = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strAutoElementFloorOffset", AssignablePropertyType.Geometry)]
        public bool AutoElementFloorOffset
        {
            get { return autoElementFloorOffset; }
            set { autoElementFloorOffset = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strElementFloorOffset", AssignablePropertyType.Geometry)]
        public double ElementFloorOffset
        {
            get { return elementFloorOffset; }
            set { elementFloorOffset = value; }
        }

        #endregion
        /// <summary>
        /// Moves each edge with negative dx and a dy within 0.001 of zero parallel by -offset.
        /// Example: the edge (2,0) to (0,0) has dx = -2 and dy = 0, so it moves, while (0,0) to
        /// (2,0) has dx = 2 and stays. An edge from (2,0) to (0,0.0005) also moves, because its dy
        /// is inside the tolerance.
        /// </summary>
        internal static void ExtendBottomEdge(Poly2 poly, double offset)
        {
            // A polygon with no edges is left as it is.
            if (poly.EdgeCount < 1) return;
            // One Line2 is reused, and GetEdge fills it on each pass.
            Line2 edge = new Line2();
            double dy = 0;
            for (int i = 0; i < poly.EdgeCount; i++)
            {
                poly.GetEdge(i, edge);
                double dx = edge.p2.x - edge.p1.x;
                dy = edge.p2.y - edge.p1.y;

                if ((dx < 0) && Util.NearZero(dy, 0.001))
                {
                    poly.MoveEdgeParallel(i, -offset);
                }
            }
        }
        /// <summary>
        /// This is the single list of copied fields. A new field must be added here as well as to
        /// serialization and to both defaults methods, or it will be dropped by copies.
        /// </summary>
        private void CopyFieldsTo(OpeningObjectProperties target)
        {
            target.objectFile = objectFile;

            target.width          = width;
            target.height         = height;
            target.parapetHeight  = parapetHeight;
            target.leftHinge      = leftHinge;

            target.autoElementFloorOffset = autoElementFloorOffset;
            target.elementFloorOffset = elementFloorOffset;
        }

        #region Fields

        /// <summary>
        /// These protected fields are written directly by CopyFieldsTo, by serialization and by the
        /// defaults methods, without going through the property setters.
        /// </summary>
        protected string objectFile;

        protected double width;
        protected double height;
        protected double parapetHeight;
        protected bool leftHinge;

        protected bool autoElementFloorOffset;
        protected double elementFloorOffset;
        #endregion
    }
}
