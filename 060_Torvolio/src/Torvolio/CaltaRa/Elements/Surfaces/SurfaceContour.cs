/*
 * Stores the four border distances of a surface contour, a reference Guid and flags for creation,
 * inner contour, inversion and uniform borders. Instances are copied field by field by the copy
 * constructor, which Clone uses, and saved through the ISerializable pair.
 */
using System;
using System.Runtime.Serialization;

namespace Torvolio.CaltaRa.Elements.Surfaces
{
    [Serializable]
    public class SurfaceContour : ICloneable, ISerializable
    {
        /// <summary>
        /// A new contour has create set to true, all borders at 0 and every other flag false.
        /// </summary>
        public SurfaceContour(Guid refGuid)
        {
            create = true;
            refGuid_ = refGuid;
        }

        /// <summary>
        /// Every field is a value type, so the copy shares no state with its source.
        /// </summary>
        public SurfaceContour(SurfaceContour source)
        {
            create = source.create;
            leftBorder = source.leftBorder;
            rightBorder = source.rightBorder;
            lowerBorder = source.lowerBorder;
            upperBorder = source.upperBorder;
            refGuid_ = source.refGuid_;
            isUniformBorder_ = source.isUniformBorder_;
            innerContour_ = source.innerContour_;
            inverted_ = source.inverted_;
        }

        /// <summary>
        /// Every key except IsUniformBorder is required; a missing key makes the standard
        /// SerializationInfo getters throw and stops the read.
        /// </summary>
        public SurfaceContour(SerializationInfo info, StreamingContext context)
        {
            leftBorder = info.GetDouble("LeftBorder");
            rightBorder = info.GetDouble("RightBorder");
            upperBorder = info.GetDouble("UpperBorder");
            lowerBorder = info.GetDouble("LowerBorder");
            // A stream without this key loads with non-uniform borders.
            try
            {
                isUniformBorder_ = info.GetBoolean("IsUniformBorder");
            }
            catch
            {
                isUniformBorder_ = false;  
            }
            innerContour_ = info.GetBoolean("InnerContour");
            inverted_ = info.GetBoolean("Inverted");
            create = info.GetBoolean("Create");
            refGuid_ = (Guid)info.GetValue("RefGuid", typeof(Guid));
        }

        public object Clone()
        {
            return new SurfaceContour(this);
        }

        /// <summary>
        /// Keys must match the ones the serialization constructor reads; their order does not
        /// matter.
        /// </summary>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("LeftBorder", leftBorder);
            info.AddValue("RightBorder", rightBorder);
            info.AddValue("UpperBorder", upperBorder);
            info.AddValue("LowerBorder", lowerBorder);
            info.AddValue("Create", create);
            info.AddValue("RefGuid", refGuid_);
            info.AddValue("InnerContour", innerContour_);
            info.AddValue("Inverted", inverted_);
            info.AddValue("IsUniformBorder", isUniformBorder_);
        }

        #region Properties

        public double LeftBorder
        {
            get { return leftBorder; }
            set { leftBorder = value; }
        }

        public double RightBorder
        {
            get { return rightBorder; }
            set { rightBorder = value; }
        }

        public double UpperBorder
        {
            get { return upperBorder; }
            set { upperBorder = value; }
        }

        public double LowerBorder
        {
            get { return lowerBorder; }
            set { lowerBorder = value; }
        }

        public bool Inverted
        {
            get { return inverted_; }
            set { inverted_ = value; }
        }

        public bool Create
        {
            get { return create; }
            set { create = value; }
        }

        public Guid RefGuid
        {
            get { return refGuid_; }
            set { refGuid_ = value; }
        }

        public bool IsUniformBorder
        {
            get { return isUniformBorder_; }
            set { isUniformBorder_ = value; }
        }

        public bool InnerContour
        {
            get { return innerContour_; }
            set { innerContour_ = value; }
        }
        #endregion

        #region Fields

        double leftBorder;
        double rightBorder;
        double upperBorder;
        double lowerBorder;
        bool isUniformBorder_;
        Guid refGuid_;
        bool create;
        bool innerContour_;
        bool inverted_;

        #endregion
    }

}
