/*
 * Stores a principal cornice's type, height, board width, right-angle flag and angle. It moves
 * these between instances, binary serialization and configuration defaults. SetupPropsBase is the
 * single copy routine behind CopyValuesFrom, CopyValuesTo and the copy constructor that Clone
 * uses. Defaults live in a CorniceProperties subcategory of the supplied category, which
 * WriteDefaults creates when needed. Compare checks the same five fields, using a tolerance for
 * the doubles.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Roof
{
    [Serializable()]
    public class PrincipalCorniceProperties:ICloneable
        , ISerializable
        , Torvolio.CyGUI.Base.ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Has no initializer, so new instances start with the enum's zero value.
        /// </summary>
        ePrincipalCorniceType pctype;
        double height = 0.16;
        double boardwidth = 0.019;
        bool rightAngled = true;
        double angle = System.Math.PI / 4;
        internal const double corniceBoardThickness = 0.005;
        public PrincipalCorniceProperties()
            : base() {
        }
        public PrincipalCorniceProperties(PrincipalCorniceProperties source)
            :base() {
            // A null source throws BaseArgumentNullException from CopyValuesFrom.
            CopyValuesFrom(source);
        }
        //Serialization
        protected PrincipalCorniceProperties(SerializationInfo info, StreamingContext context) {
            pctype = (ePrincipalCorniceType)info.GetValue("typ",typeof(ePrincipalCorniceType));
            boardwidth = (double)info.GetValue("boardwidth", typeof(double));
            height = (double)info.GetValue("height", typeof(double));
            // SerializationInfo.GetValue throws when a name is absent. Streams without angle or
            // rightAngled therefore fall back to PI/4 and true instead of failing, while typ,
            // boardwidth and height must be present.
            try{
            angle = (double)info.GetValue("angle", typeof(double));
            }catch{
                angle = System.Math.PI / 4;
            }
            try{
                rightAngled = (bool)info.GetValue("rightAngled", typeof(bool));
            } catch {
                rightAngled = true;
            }
        }

        /// <summary>
        /// Copies all five value fields from source to p; both callers rule out null and self-copy
        /// before calling it.
        /// </summary>
        void SetupPropsBase(PrincipalCorniceProperties p, PrincipalCorniceProperties source) {
            p.pctype = source.pctype;
            p.height = source.height;
            p.boardwidth = source.boardwidth;
            p.rightAngled = source.rightAngled;
            p.angle = source.angle;
        }
        public void CopyValuesFrom(PrincipalCorniceProperties source) {
            if (source == null) {
                throw new BaseArgumentNullException("source");
            }
            if (source == this) {
                return;
            }
            SetupPropsBase(this, source);
            return;
        }
        public void CopyValuesTo(PrincipalCorniceProperties destination) {
            if (destination == null) {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this) {
                return;
            }
            SetupPropsBase(destination, this);
            return;
        }

        /// <summary>
        /// Only the three brickwork types return the board width, for example 0.019. Nothing and
        /// every other type give 0.0.
        /// </summary>
        public double GetThicknessBoardInFront() {
            switch (this.pctype) {
            case ePrincipalCorniceType.nothing:
                return 0.0;
            case ePrincipalCorniceType.brickwork:
            case ePrincipalCorniceType.double_brickwork:
            case ePrincipalCorniceType.double_brickwork_inverted:
                return this.boardwidth;
            default:
                return 0.0;
            }
        }
        /// <summary>
        /// An internal second name for boardwidth; reading or writing it is the same as using
        /// BoardWidth.
        /// </summary>
        internal double fug { get { return boardwidth; } set { boardwidth = value; } }
        public ePrincipalCorniceType Typ {
            set { pctype = value; }
            get { return pctype; }
        }
        public double Height{
            set { height = value; }
            get { return height; }
        }
        public double BoardWidth{
            set { boardwidth = value; }
            get { return boardwidth; }
        }
        public bool RightAngled {
            set { rightAngled = value; }
            get { return rightAngled; }
        }
        public double Angle {
            set { angle = value; }
            get { return angle; }
        }

        /// <summary>
        /// These keys must match the names the serialization constructor reads.
        /// </summary>
        public void GetObjectData(SerializationInfo info, StreamingContext context) {
            info.AddValue("typ", pctype);
            info.AddValue("boardwidth", boardwidth);
            info.AddValue("height", height);
            info.AddValue("angle", angle);
            info.AddValue("rightAngled", rightAngled);
        }

        /// <summary>
        /// Returns false only when no configuration category is supplied. If the CorniceProperties
        /// subcategory is missing, the fields stay as they are and the result is still true. When
        /// it exists, each missing or null option resets its field to a fixed value: rightAngled
        /// becomes false rather than the field's initial true, and the type becomes nothing.
        /// </summary>
        public bool ReadDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs) {
            CyConfigCategory categoryConfig = eventArgs.ConfigCategory;
            bool bOK = true;
            if (categoryConfig != null) {
                CyConfigCategory c = categoryConfig.FindCategory("CorniceProperties");
                if (c != null) {
                    CyConfigOption co = c.Options["height"];
                    if (co != null && co.Value != null) {
                        height = (double)co.Value;
                    } else {
                        height = 0.16;
                    }
                    co = c.Options["boardwidth"];
                    if (co != null && co.Value != null) {
                        boardwidth = (double)co.Value;
                    } else {
                        boardwidth = 0.019;
                    }
                    co = c.Options["angle"];
                    if (co != null && co.Value != null) {
                        angle = (double)co.Value;
                    } else {
                        angle = System.Math.PI / 4;
                    }
                    co = c.Options["rightAngled"];
                    if (co != null && co.Value != null) {
                        rightAngled = (bool)co.Value;
                    } else {
                        rightAngled = false;
                    }
                    co = c.Options["type"];
                    if (co != null && co.Value != null) {
                        // The object is unboxed straight to the enum, and WriteDefaults stores the
                        // type as an int.
                        pctype = (ePrincipalCorniceType)co.Value;
                    } else {
                        pctype = ePrincipalCorniceType.nothing;
                    }
                }
            } else {
                bOK = false;
            }
            return bOK;
        }
        /// <summary>
        /// Creates the CorniceProperties subcategory when it is absent, then writes each option the
        /// lookup returns. Returns false only when no category is supplied; no PersistChanges call
        /// is made here.
        /// </summary>
        public bool WriteDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs) {
            bool bOK = true;
            CyConfigCategory categoryConfig = eventArgs.ConfigCategory;
            if (categoryConfig != null) {
                CyConfigCategory categoryRafterProperties = categoryConfig.FindCategory("CorniceProperties");
                if (categoryRafterProperties == null) {
                    categoryRafterProperties = new CyConfigCategory("CorniceProperties");
                    categoryConfig.Categories.Add(categoryRafterProperties);
                }
                CyConfigOption co = categoryRafterProperties.Options["height", true];
                if (co != null) {
                    co.Value = this.height;
                }
                co = categoryRafterProperties.Options["boardwidth", true];
                if (co != null) {
                    co.Value = this.boardwidth;
                }
                co = categoryRafterProperties.Options["angle", true];
                if (co != null) {
                    co.Value = this.angle;
                }
                co = categoryRafterProperties.Options["rightAngled", true];
                if (co != null) {
                    co.Value = this.rightAngled;
                }
                co = categoryRafterProperties.Options["type", true];
                if (co != null) {
                    co.Value = (int)this.pctype;
                }
            } else {
                bOK = false;
            }
            return bOK;
        }

        #region ICloneable Members

        /// <summary>
        /// Goes through the copy constructor, so the clone holds its own values for all five
        /// fields.
        /// </summary>
        public object Clone() {
            PrincipalCorniceProperties cloneProp = new PrincipalCorniceProperties(this);
            return cloneProp;
        }

        /// <summary>
        /// The enum and bool fields must match exactly, and the doubles only within
        /// CyMath.Util.NearEqual's tolerance. A null test throws NullReferenceException.
        /// </summary>
        public bool Compare(PrincipalCorniceProperties test) {
            if (this.pctype != test.pctype) return false;
            if (this.rightAngled != test.rightAngled) return false;
            if (!CyMath.Util.NearEqual(this.boardwidth, test.boardwidth)) return false;
            if (!CyMath.Util.NearEqual(this.height, test.height)) return false;
            if (!CyMath.Util.NearEqual(this.angle, test.angle)) return false;
            return true;
        }
        #endregion
    }
}
