/*
 * Holds the jamb wall distance for a roof crease and derives display heights from the crease
 * geometry. Only jambWallDistance is kept as a value; it moves through binary serialization, the
 * dialog copy methods and the configuration defaults. ParentCrease must be assigned before any
 * height method is used, because each one reads pitch, height and thicknesses from it. Each Get
 * method derives a height from the crease. Its Set partner inverts that formula and returns the
 * matching crease height without assigning anything. Most height methods catch any exception and
 * return a fallback value instead.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyRoof;

namespace Torvolio.CaltaRa.Elements.Roof
{
    [Serializable()]
    public class JampSillProperties : CyGUI.Base.CyDialogData, CyGUI.Base.ICyDialogDefaultsProvider
    {
        //The distance of the brick wall from the edge of the roof
        //Along direction perpendicular to RoofCrease direction.
        private double jambWallDistance = 0.4;

        /// <summary>
        /// Not serialized and not transferred by CopyValuesFrom or CopyValuesTo. Deserialized,
        /// copied and cloned instances therefore start with no crease, and most height methods take
        /// their catch branch until ParentCrease is assigned.
        /// </summary>
        private RoofCrease parentCrease;
        //public methods and properties
        public JampSillProperties() 
            : base() {
        }
        public JampSillProperties(JampSillProperties source)
            : base() {
            // Reuses CopyValuesFrom, so only jambWallDistance is taken from source, and a null
            // source throws BaseArgumentNullException there.
            this.CopyValuesFrom((CyDialogData)source);
            
        }
        //Serialization
        protected JampSillProperties(SerializationInfo info, StreamingContext context)
            : base() {
            // Only the distance is read back, under the same key that GetObjectData writes.
            jambWallDistance = (double)info.GetValue("JambWallDistance", typeof(double));
        }

        public override void CopyValuesFrom(CyDialogData source) {
            // The as-cast turns both a null source and a differently typed source into null, so
            // both cases throw the same BaseArgumentNullException.
            JampSillProperties sourceProps = source as JampSillProperties;
            if (sourceProps == null) {
                throw new BaseArgumentNullException("sourceProps");
            }
            jambWallDistance = sourceProps.JambWallDistance;
            
            return;
        }
        public override void CopyValuesTo(CyDialogData destination) {
            JampSillProperties destinationProps = destination as JampSillProperties;
            // The type test also fails for null, so a null or foreign destination throws before
            // any assignment.
            if (!(destination is JampSillProperties)) {
                throw new BaseArgumentNullException("destinationProps");
            }
            destinationProps.JambWallDistance = jambWallDistance;
            return;
        }
        public override void GetObjectData(SerializationInfo info, StreamingContext context) {
            info.AddValue("JambWallDistance", jambWallDistance);

        }
        public override object Clone() {
            JampSillProperties cloneOpt = new JampSillProperties(this);
            return cloneOpt;
        }

        /// <summary>
        /// Returns false when the category is missing or has no JambWallDistance option, and the
        /// distance is left unchanged in that case. An option that exists but holds a null value
        /// sets 0.1, not the initial 0.4.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
            bool bOK = true;
            CyConfigCategory c = eventArgs.ConfigCategory;
            if (c != null) {
                CyConfigOption o = c.Options["JambWallDistance"];
                if (o == null) {
                    bOK = false;
                } else {
                    if (o.Value != null) {
                        // The cast unboxes, so the stored value must be a boxed double. Otherwise
                        // an InvalidCastException reaches the caller, because this method has no
                        // try block.
                        jambWallDistance = (double)o.Value;
                    } else {
                        jambWallDistance = 0.1;
                    }
                }
            } else {
                bOK = false;
            }
            return bOK;
        }
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
            bool bOK = true;
            CyConfigCategory c = eventArgs.ConfigCategory;
            if (c != null) {
                // The second indexer argument is passed as true, and the value is written whenever
                // the option exists, including a first save where it holds no value yet.
                CyConfigOption o = c.Options["JambWallDistance", true];
                if (o != null) {
                    o.Value = jambWallDistance;
                }
                // The persist result becomes the return value, so a save that fails reports false
                // even though the option was updated. This call runs even when the option lookup
                // returned null.
                bOK = c.Configuration.PersistChanges();
            } else {
                bOK = false;
            }
            return bOK;
        }

        /// <summary>
        /// Works in a section perpendicular to the crease, with the crease edge at x = 0. l1 is the
        /// vertical line x = jambWallDst; l2 passes through (0, eavesHeight) and rises
        /// Util.Sin(pitch) per Util.Cos(pitch), so the hit is at eavesHeight + jambWallDst·Sin/Cos.
        /// Example: height 3.0, thickness 0.2, Cos 0.8, Sin 0.6 and distance 0.4 give eavesHeight
        /// 3.0 − 0.25 = 2.75, and then 2.75 + 0.3 = 3.05.
        /// </summary>
        public double GetParapetWallHeight() {
            try {
                double jambWallDst = this.jambWallDistance;
                double thickness = this.parentCrease.ConstructionThickness;
                double pitch = this.parentCrease.Pitch;
                Line2 l1 = new Line2(jambWallDst, 0.0, jambWallDst, 1.0);
                double eavesHeight = this.parentCrease.Height - thickness / Util.Cos(pitch);
                Line2 l2 = new Line2(0.0, eavesHeight, Util.Cos(pitch), eavesHeight + Util.Sin(pitch));
                Intersection2.LineIntersectionResult inters = Intersection2.IntersectionTwoLines(l1, l2);
                // No intersection gives 0.0, while any exception, for example when no ParentCrease
                // is set, gives -1.0, so the two outcomes differ.
                if (inters.Hit == false) {
                    return 0.0;
                }
                double height = inters.IntersectionPoint.y;
                return height;
            } catch {
                return -1.0;
            }
        }
        /// <summary>
        /// Inverts GetParapetWallHeight. l2 passes through (jambWallDst, hk) with the same slope
        /// and is cut at x = 0, giving hk − jambWallDst·Sin/Cos; the thickness term is then added
        /// back. Continuing the example, hk 3.05 gives 3.05 − 0.3 + 0.25 = 3.0, which is the crease
        /// height. Exceptions yield 0.0.
        /// </summary>
        public double SetParapetWallHeight(double hk) {
            try {
                double jambWallDst = this.jambWallDistance;
                double thickness = this.parentCrease.ConstructionThickness;
                double pitch = this.parentCrease.Pitch;
                Line2 l1 = new Line2(0.0, 0.0, 0.0, 1.0);
                Line2 l2 = new Line2(jambWallDst, hk, jambWallDst + Util.Cos(pitch), hk + Util.Sin(pitch));
                Intersection2.LineIntersectionResult inters = Intersection2.IntersectionTwoLines(l1, l2);
                double eavesHeight = inters.IntersectionPoint.y + thickness / Util.Cos(pitch);
                return eavesHeight;
            } catch {
                return 0.0;
            }
        }
        /// <summary>
        /// Lowers the crease height by the vertical rise over the overhang. Example: height 3.0,
        /// overhang 0.5 and a pitch with tangent 0.75 give 3.0 − 0.375 = 2.625. Exceptions yield
        /// -1.0.
        /// </summary>
        public double GetEavesHeight() {
            try {
                double height = this.parentCrease.Height;
                double overhang = this.parentCrease.Overhang;
                double pitch = this.parentCrease.Pitch;
                double eavesHeight = height - overhang * System.Math.Tan(pitch);
                return eavesHeight;
            } catch {
                return -1.0;
            }
        }
        /// <summary>
        /// Adds the cladding thickness to GetEavesHeight, made vertical by dividing by the cosine
        /// of the pitch. Without a parent roof, or on any exception, the plain eaves height is
        /// returned, and that value is itself -1.0 when no crease is set.
        /// </summary>
        public double GetEavesHeightTopCladding() {
            try {
                double eavesHeight = GetEavesHeight();
                double topCladdingThickness = 0.0;
                AECRoofElement roof = this.parentCrease.ParentRoof;
                if (roof != null) {
                    topCladdingThickness = roof.RoofProps.CladdingProps.CladdingThickness / System.Math.Cos(parentCrease.Pitch);
                } else {
                    return GetEavesHeight();
                }
                eavesHeight = eavesHeight + topCladdingThickness;
                return eavesHeight;
            } catch {
                return GetEavesHeight();
            }
        }
        public double SetEavesHeight(double eavesHeight) {
            try {
                double pitch = this.parentCrease.Pitch;
                // Near a vertical pitch the cosine approaches zero and the tangent grows without
                // bound, so at or below 0.0002 the input is returned unchanged. Otherwise 2.625 +
                // 0.5·0.75 gives back 3.0.
                if (Util.Cos(pitch) > 0.0002) {
                    return eavesHeight + this.parentCrease.Overhang * Util.Tan(pitch);
                } else {
                    return eavesHeight;
                }
            } catch {
                return eavesHeight;
            }
        }
        /// <summary>
        /// Has no try block. With no ParentCrease, SetEavesHeight falls back to its input, but the
        /// ParentRoof access here throws a NullReferenceException to the caller.
        /// </summary>
        public double SetEavesHeightTopCladding(double eavesHeight) {
            double cl = SetEavesHeight(eavesHeight);
            double topCladdingThickness = 0.0;
            AECRoofElement roof = this.parentCrease.ParentRoof;
            if (roof != null) {
                topCladdingThickness = roof.RoofProps.CladdingProps.CladdingThickness / System.Math.Cos(parentCrease.Pitch);
            } else {
                return cl;
            }
            cl = cl - topCladdingThickness;
            return cl;
        }
        /// <summary>
        /// The thickness starts as the crease's RoofCladdingThickness and is replaced by the parent
        /// roof's cladding setting when a parent roof exists. It is then added vertically, so
        /// height 3.0, thickness 0.04 and cosine 0.8 give 3.05.
        /// </summary>
        public double GetJambSillHeight() {
            try {
                double pitch = this.parentCrease.Pitch;
                double roofCladdingThickness = this.parentCrease.RoofCladdingThickness;
                AECRoofElement roof = this.parentCrease.ParentRoof;
                if (roof != null) {
                    roofCladdingThickness = roof.RoofProps.CladdingProps.CladdingThickness;
                }
                return this.parentCrease.Height + roofCladdingThickness / Util.Cos(pitch);
            } catch {
                return -1.0;
            }
        }
        /// <summary>
        /// Subtracts the same vertical cladding term, so passing in GetJambSillHeight's result
        /// returns the crease height: 3.05 − 0.05 = 3.0.
        /// </summary>
        public double SetJambSillHeight(double jambSillHeight) {
            try {
                double pitch = this.parentCrease.Pitch;
                double roofCladdingThickness = this.parentCrease.RoofCladdingThickness;
                AECRoofElement roof = this.parentCrease.ParentRoof;
                if (roof != null) {
                    roofCladdingThickness = roof.RoofProps.CladdingProps.CladdingThickness;
                }
                return jambSillHeight - roofCladdingThickness / Util.Cos(pitch);
            } catch {
                return jambSillHeight;
            }
        }
        /// <summary>
        /// Lowers the crease height by the rafter depth measured vertically. Example: rafter height
        /// 0.16 with cosine 0.8 gives 3.0 − 0.2 = 2.8. SetJambSillHeightBE adds the same term back.
        /// </summary>
        public double GetJambSillHeightBE() {
            try {
                double rafterheight = this.parentCrease.Rafter.Height;
                return this.parentCrease.Height - rafterheight / Util.Cos(this.parentCrease.Pitch);
            } catch {
                return -1.0;
            }
        }
        public double SetJambSillHeightBE(double jambSillHeightBE) {
            try {
                double rafterheight = this.parentCrease.Rafter.Height;
                double pitch = this.parentCrease.Pitch;
                return jambSillHeightBE + rafterheight / Util.Cos(pitch);
            } catch {
                return jambSillHeightBE;
            }
        }


        /// <summary>
        /// No range check is made here; the value sets the x position of the vertical line in
        /// GetParapetWallHeight.
        /// </summary>
        public double JambWallDistance {
            set { jambWallDistance = value; }
            get { return jambWallDistance; }
        }

        public RoofCrease ParentCrease {
            set { parentCrease = value; }
            get { return parentCrease; }
        }
    }
}
