/*
 * Holds a building's name and its list of stories, which starts empty and can be added to but not
 * replaced.
 */
namespace Torvolio.PlugIns.PowerPlan.Export
{
    using System.Collections.Generic;
    

    public class BuildingInfo
    {
        public string Name { get; private set; }

        public List<StoryInfo> Stories { get; } = new List<StoryInfo>();

        public BuildingInfo(string name)
        {
            this.Name = name;
        }
    }
}
