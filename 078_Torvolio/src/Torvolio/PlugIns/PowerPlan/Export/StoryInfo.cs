/*
 * Holds a story's name and its rooms; the room list starts empty and cannot be replaced from
 * outside.
 */
namespace Torvolio.PlugIns.PowerPlan.Export
{
    using System.Collections.Generic;
    

    public class StoryInfo
    {
        public List<RoomInfo> Rooms { get; private set; } = new List<RoomInfo>();

        public StoryInfo(string name)
        {
            this.Name = name;
        }

        public string Name { get; private set; }
    }
}
