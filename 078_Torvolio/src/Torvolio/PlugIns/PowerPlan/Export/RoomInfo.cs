/*
 * Holds a room's name and the power items in it; both can be replaced after construction.
 */
namespace Torvolio.PlugIns.PowerPlan.Export
{
    using System.Collections.Generic;
    

    public class RoomInfo
    {
        public List<PowerItem> PowerItems { get; set; } = new List<PowerItem>();

        public RoomInfo(string name)
        {
            this.Name = name;
        }

        public string Name { get; set; }
    }
}
