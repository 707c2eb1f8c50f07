/*
 * Holds rafter width, height, angle, head distance, two cut types with their angles, a maximum
 * wall distance and an untyped tag. These move through dialog copying, binary serialization and
 * configuration defaults. The tag is copied by CopyValuesFrom, and so by the copy constructor and
 * Clone. It is not serialized, written to defaults or copied by CopyValuesTo. Defaults live in a
 * RafterProperties subcategory of the supplied category, with the cut types stored as int.
 */
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyNcStruct;
using Torvolio.CyMath.Geo3D;
using System.Runtime.Serialization;
using System;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.Roof
{
    [Serializable()]
    public class RafterProperties : CyGUI.Base.CyDialogData, CyGUI.Base.ICyDialogPageProvider, Torvolio.CyGUI.Base.ICyDialogDefaultsProvider, ICloneable, ISerializable
    {
        /// <summary>
        /// These initial values equal the fallbacks ReadDefaults uses for missing options, so a
        /// fresh instance and one read from a subcategory with no options agree.
        /// </summary>
        double width = 0.08;
        double height = 0.16;
        double angle = 0.0;
        double headDistance = 0.1;

        eRafterCutType cutType1 = eRafterCutType.eVertical;
        double cutAngle1;
        eRafterCutType cutType2 = eRafterCutType.eHorizontal;
        double cutAngle2;

        double maxWallDistance = 0.75;

        /// <summary>
        /// An opaque reference that is shared, not duplicated, when CopyValuesFrom runs; it never
        /// enters serialization or configuration.
        /// </summary>
        object tag;

        public RafterProperties()
            : base() {
        }
        /// <summary>
        /// Sets every value except maxWallDistance, which keeps 0.75, and tag, which stays null.
        /// </summary>
        public RafterProperties(Double width,Double height,
            eRafterCutType cutType1, Double cutAngle1,
            eRafterCutType cutType2, Double cutAngle2,
            Double angle, Double headDistance)
            : base() {
            this.width = width;
            this.height = height;
            this.cutType1 = cutType1;
            this.cutAngle1 = cutAngle1;
            this.cutType2 = cutType2;
            this.cutAngle2 = cutAngle2;
            this.angle = angle;
            this.headDistance = headDistance;
        }

        public RafterProperties(RafterProperties source) :base(){
            // Inherits CopyValuesFrom's checks, so a null source or one that is not a
            // RafterProperties throws BaseArgumentNullException.
            CopyValuesFrom(source);
        }
        //Serialization
        protected RafterProperties(SerializationInfo info, StreamingContext context) :base(){
            width = (double)info.GetValue("Width", typeof(double));
            height = (double)info.GetValue("Height", typeof(double));
            angle = (double)info.GetValue("Angle", typeof(double));
            cutType1 = (eRafterCutType)info.GetValue("CutType1", typeof(eRafterCutType));
            cutAngle1 = (double)info.GetValue("CutAngle1", typeof(double));
            cutType2 = (eRafterCutType)info.GetValue("CutType2", typeof(eRafterCutType));
            cutAngle2 = (double)info.GetValue("CutAngle2", typeof(double));
            headDistance = (double)info.GetValue("HeadDistance", typeof(double));
            // The stream must contain all nine of these keys, because SerializationInfo.GetValue
            // throws on a missing name. The maximum wall distance is stored under MaxDistance.
            maxWallDistance = (double)info.GetValue("MaxDistance", typeof(double));
        }
        /// <summary>
        /// Null and self-copy are handled before the cast. A source of another CyDialogData type
        /// becomes null through as and throws with the name sourceProps.
        /// </summary>
        public override void CopyValuesFrom(CyGUI.Base.CyDialogData source){
            if(source==null)throw new BaseArgumentNullException("source");
            if (source == this) return;
            RafterProperties sourceProps = source as RafterProperties;
            if (sourceProps == null) {
                throw new BaseArgumentNullException("sourceProps");
            }
            width = sourceProps.Width;
            height = sourceProps.Height;
            angle = sourceProps.Angle;
            headDistance = sourceProps.HeadDistance;
            cutType1 = sourceProps.CutType1;
            cutAngle1 = sourceProps.CutAngle1;
            cutType2 = sourceProps.CutType2;
            cutAngle2 = sourceProps.CutAngle2;
            maxWallDistance = sourceProps.MaxDistance;
            // This is a reference copy, so both instances then point to the same tag object.
            tag = sourceProps.tag;
            return;
        }
        /// <summary>
        /// Mirrors CopyValuesFrom except that tag is not transferred, so the destination keeps its
        /// own tag.
        /// </summary>
        public override void CopyValuesTo(CyGUI.Base.CyDialogData destination) {
            if (destination == null) throw new BaseArgumentNullException("destination");
            if (destination == this) return;
            RafterProperties destinationProps = destination as RafterProperties;
            if (!(destination is RafterProperties)) {
                throw new BaseArgumentNullException("destinationProps");
            }
            destinationProps.Width = width;
            destinationProps.Height = height;
            destinationProps.Angle = angle;
            destinationProps.HeadDistance = headDistance;
            destinationProps.CutType1 = cutType1;
            destinationProps.CutAngle1 = cutAngle1;
            destinationProps.CutType2 = cutType2;
            destinationProps.cutAngle2 = cutAngle2;
            destinationProps.MaxDistance = maxWallDistance;
            return;
        }
        /// <summary>
        /// Writes the same nine keys the serialization constructor reads; tag is left out.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context) {

            info.AddValue("Width", width);
            info.AddValue("Height", height);
            info.AddValue("Angle", angle);
            info.AddValue("HeadDistance", headDistance);
            info.AddValue("CutType1", cutType1);
            info.AddValue("CutAngle1", cutAngle1);
            info.AddValue("CutType2", cutType2);
            info.AddValue("CutAngle2", cutAngle2);
            info.AddValue("MaxDistance", maxWallDistance);
        }

        /// <summary>
        /// Adds no pages; the return value only reports whether args was supplied.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args) {
            if(args==null)return false;
            return true;
        }

        /// <summary>
        /// Returns false only when no configuration category is supplied. A missing
        /// RafterProperties subcategory leaves all fields unchanged and still returns true.
        /// Otherwise each absent or null option resets its field to the initializer value; for
        /// example, a missing MaxDistance gives 0.75.
        /// </summary>
        public bool ReadDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs) {
            CyConfigCategory categoryConfig = eventArgs.ConfigCategory;
            bool bOK = true;
            if (categoryConfig != null) {
                CyConfigCategory c = categoryConfig.FindCategory("RafterProperties");
                if (c != null) {
                    CyConfigOption co = c.Options["Width"];
                    if (co != null && co.Value != null) {
                        width = (double)co.Value;
                    } else {
                        width = 0.08;
                    }
                    co = c.Options["Height"];
                    if (co != null && co.Value != null) {
                        height = (double)co.Value;
                    } else {
                        height = 0.16;
                    }
                    co = c.Options["Angle"];
                    if (co != null && co.Value != null) {
                        angle = (double)co.Value;
                    } else {
                        angle = 0.0;
                    }
                    co = c.Options["HeadDistance"];
                    if (co != null && co.Value != null) {
                        headDistance = (double)co.Value;
                    } else {
                        headDistance = 0.10;
                    }
                    co = c.Options["CutType1"];
                    if (co != null && co.Value != null) {
                        // The stored object is unboxed straight to eRafterCutType, and
                        // WriteDefaults stores the cut types as int.
                        cutType1 = (eRafterCutType)co.Value;
                    } else {
                        cutType1 = eRafterCutType.eVertical;
                    }
                    co = c.Options["CutAngle1"];
                    if (co != null && co.Value != null) {
                        // The property setter only assigns the field, so this has the same effect
                        // as assigning cutAngle1 directly.
                        this.CutAngle1 = (double)co.Value;
                    } else {
                        this.CutAngle1 = 0.0;
                    }
                    co = c.Options["CutType2"];
                    if (co != null && co.Value != null) {
                        this.cutType2 = (eRafterCutType)co.Value;
                    } else {
                        this.cutType2 = eRafterCutType.eHorizontal;
                    }
                    co = c.Options["CutAngle2"];
                    if (co != null && co.Value != null) {
                        this.CutAngle2 = (double)co.Value;
                    } else {
                        this.CutAngle2 = 0.0;
                    }
                    co = c.Options["MaxDistance"];
                    if (co != null && co.Value != null) {
                        this.maxWallDistance = (double)co.Value;
                    } else {
                        this.maxWallDistance = 0.75;
                    }
                }
            } else {
                bOK = false;
            }
            return bOK;
        }
        public bool WriteDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs) {
            bool bOK = true;
            CyConfigCategory categoryConfig = eventArgs.ConfigCategory;
            if (categoryConfig != null) {
                // Creates the subcategory on the first write, then sets each option the lookup
                // returns. Returns false only when no category is supplied. No PersistChanges call
                // is made here, and tag is not written.
                CyConfigCategory categoryRafterProperties = categoryConfig.FindCategory("RafterProperties");
                if (categoryRafterProperties == null) {
                    categoryRafterProperties = new CyConfigCategory("RafterProperties");
                    categoryConfig.Categories.Add(categoryRafterProperties);
                }
                CyConfigOption co = categoryRafterProperties.Options["Width", true];
                if (co != null) {
                    co.Value = this.width;
                }
                co = categoryRafterProperties.Options["Height", true];
                if (co != null) {
                    co.Value = this.height;
                }
                co = categoryRafterProperties.Options["Angle", true];
                if (co != null) {
                    co.Value = this.angle;
                }
                co = categoryRafterProperties.Options["HeadDistance", true];
                if (co != null) {
                    co.Value = this.headDistance;
                }
                co = categoryRafterProperties.Options["CutType1", true];
                if (co != null) {
                    // The cut types are written as int, and ReadDefaults unboxes them back to
                    // eRafterCutType.
                    co.Value = (int)this.cutType1;
                }
                co = categoryRafterProperties.Options["CutAngle1", true];
                if (co != null) {
                    co.Value = this.cutAngle1;
                }
                co = categoryRafterProperties.Options["CutType2", true];
                if (co != null) {
                    co.Value = (int)this.cutType2;
                }
                co = categoryRafterProperties.Options["CutAngle2", true];
                if (co != null) {
                    co.Value = this.cutAngle2;
                }
                co = categoryRafterProperties.Options["MaxDistance", true];
                if (co != null) {
                    co.Value = this.maxWallDistance;
                }
            } else {
                bOK = false;
            }
            return bOK;
        }

        /// <summary>
        /// Goes through the copy constructor, so the result is a new instance with all values and
        /// the same tag reference.
        /// </summary>
        public override object Clone() {
            RafterProperties rp = new RafterProperties(this);
            return rp;
        }

        public double Width { set { width = value; } get { return width; } }
        public double Height { set { height = value; } get { return height; } }
        public double Angle { set { angle = value; } get { return angle; } }
        public double HeadDistance { set { headDistance = value; } get { return headDistance; } }
        public eRafterCutType CutType1 {
            set { cutType1 = value; }
            get { return cutType1; }
        }
        public eRafterCutType CutType2 {
            set { cutType2 = value; }
            get { return cutType2; }
        }
        public double CutAngle1 {
            set { cutAngle1 = value; }
            get { return cutAngle1; }
        }
        public double CutAngle2 {
            set { cutAngle2 = value; }
            get { return cutAngle2; }
        }
        /// <summary>
        /// False only when both cut types are none; a cut at either end is enough to give true.
        /// </summary>
        public bool HasCuts {
            get {
                if (cutType1 == eRafterCutType.none && cutType2 == eRafterCutType.none) {
                    return false;
                } else {
                    return true;
                }
            }
        }
        /// <summary>
        /// This is the value that serialization and the configuration defaults both store under the
        /// key MaxDistance.
        /// </summary>
        public double MaxDistance{
            set { maxWallDistance = value; }
            get { return maxWallDistance; }
        }
        public object Tag { get { return tag; } set { tag = value; } }
    }
}
