/*
 * Keeps a room's power equipment and its create flag as a property set tied to BRoom, and carries
 * both through copying, cloning and serialization. The copy constructor and Clone both go through
 * CopyValuesTo. CopyValuesTo gives the destination its own RoomPowerEquipment copy, so a change to
 * a clone does not reach the source. GetObjectData writes the two values under fixed keys, and the
 * serialization constructor reads them back under the same keys.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.PowerPlan
{
    /// <summary>
    /// The power equipment of a room, kept in the room's properties: the values the power plan
    /// wizard chose for it and whether its power symbols are created.
    /// </summary>
    [Serializable]
    public class RoomPowerEquipmentProperties : BaseProperties
    {
        private RoomPowerEquipment powerEquipment;
        private bool create;

        public RoomPowerEquipmentProperties() : base(typeof(BRoom), 0)
        {
        }

        public RoomPowerEquipmentProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
        {
        }

        public RoomPowerEquipmentProperties(RoomPowerEquipmentProperties source) : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");
            source.CopyValuesTo(this);
        }

        protected RoomPowerEquipmentProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // The key must match the one written in GetObjectData. A stored null comes back as
            // null, which is the same state as a room the wizard has not yet equipped.
            powerEquipment = info.GetValue("PowerEquipment", typeof(RoomPowerEquipment)) as RoomPowerEquipment;
            create = info.GetBoolean("Create");
        }

        /// <summary>
        /// The room's equipment values (none until the wizard equips the room).
        /// </summary>
        public RoomPowerEquipment PowerEquipment
        {
            get { return powerEquipment; }
            set { powerEquipment = value; }
        }

        /// <summary>
        /// True when the room gets power symbols.
        /// </summary>
        public bool Create
        {
            get { return create; }
            set { create = value; }
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");
            // Copying onto itself is skipped, so the equipment is never replaced by a copy of
            // itself.
            if (destination == this)
                return;
            if (!(destination is RoomPowerEquipmentProperties props))
                throw new BaseArgumentException("Parameter 'destination' is not of type 'RoomPowerEquipmentProperties'.");
            // From the base properties only ObjectName is carried over; the other two values are
            // this class's own fields.
            props.ObjectName = ObjectName;
            // The equipment is copied with its copy constructor, so the two property sets never
            // share one RoomPowerEquipment. A null equipment stays null.
            props.powerEquipment = powerEquipment != null ? new RoomPowerEquipment(powerEquipment) : null;
            props.create = create;
        }

        public override object Clone()
        {
            return new RoomPowerEquipmentProperties(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // Renaming either key would stop the serialization constructor from reading data that
            // was written earlier.
            info.AddValue("PowerEquipment", powerEquipment);
            info.AddValue("Create", create);
        }
    }
}
