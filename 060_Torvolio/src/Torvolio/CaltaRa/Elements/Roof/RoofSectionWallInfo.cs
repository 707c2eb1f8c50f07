using System;
using System.Runtime.Serialization;

namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    /// The wall that belongs under a dormer's roof section: whether it is created, the guid of the
    /// wall made for it, and where the wall takes its support.
    /// </summary>
    [Serializable()]
    public class RoofSectionWallInfo : ICloneable, ISerializable
    {
        private bool create = true;
        private Guid wallGuid = Guid.Empty;
        private eSupportingPoint supportingPointType = eSupportingPoint.OnCeiling;

        public RoofSectionWallInfo()
        {
        }

        public RoofSectionWallInfo(RoofSectionWallInfo source)
        {
            this.create = source.create;
            this.wallGuid = source.wallGuid;
            this.supportingPointType = source.supportingPointType;
        }

        //Serialization
        protected RoofSectionWallInfo(SerializationInfo info, StreamingContext context)
        {
            this.create = info.GetBoolean("Create");
            this.wallGuid = (Guid)info.GetValue("WallGuid", typeof(Guid));
            this.supportingPointType = (eSupportingPoint)info.GetValue("SupportingPointType", typeof(eSupportingPoint));
        }

        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("Create", this.create);
            info.AddValue("WallGuid", this.wallGuid);
            info.AddValue("SupportingPointType", this.supportingPointType);
        }

        public object Clone()
        {
            return new RoofSectionWallInfo(this);
        }

        /// <summary>
        /// Whether a wall is built under the section.
        /// </summary>
        public bool Create
        {
            get { return this.create; }
            set { this.create = value; }
        }

        /// <summary>
        /// The guid of the wall built for the section; Guid.Empty while there is none.
        /// </summary>
        public Guid WallGuid
        {
            get { return this.wallGuid; }
            set { this.wallGuid = value; }
        }

        public eSupportingPoint SupportingPointType
        {
            get { return this.supportingPointType; }
            set { this.supportingPointType = value; }
        }
    }
}
