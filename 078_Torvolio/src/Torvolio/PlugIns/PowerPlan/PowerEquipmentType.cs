using Torvolio.CyCore;
using Torvolio.PrilaZo;
using System;
using System.Collections.Generic;

namespace Torvolio.PlugIns.PowerPlan
{
    /// <summary>
    /// Represent a Type of Electrical Equipment like 'Bedroom Lamp'
    /// The class holds information about every Room and its applications of this equipment.
    /// </summary>
    public class PowerEquipmentType : ICopyable<PowerEquipmentType>
    {
        /// <summary>
        /// The name and description are fixed at construction; only IsEmpty and the contents of
        /// Rooms change afterwards.
        /// </summary>
        internal string Name { get; }
        internal string Description { get; }
        internal bool IsEmpty { get; set; }

        /// <summary>
        /// Room equipment entries (where height, equipment height, etc. is stored)
        /// </summary>
        internal List<RoomPowerEquipment> Rooms { get; } = new List<RoomPowerEquipment>();

        public PowerEquipmentType(string name, string description) => (Name, Description) = (name, description);

        public PowerEquipmentType(RoomPowerEquipment room)
        {
        }

        public void CopyValuesTo(PowerEquipmentType destination) => CopyValuesTo_(destination);

        /// <summary>
        /// The destination's rooms are cleared first so repeated copies do not accumulate. Each
        /// entry is built anew, so the source and destination share no room objects.
        /// </summary>
        private void CopyValuesTo_(PowerEquipmentType destination)
        {
            destination.Rooms.Clear();

            foreach (var slot in this.Rooms)
            {
                destination.Rooms.Add(new RoomPowerEquipment(slot));
            }
        }

        public void CopyValuesFrom(PowerEquipmentType source)
        {

        }
    }
}
