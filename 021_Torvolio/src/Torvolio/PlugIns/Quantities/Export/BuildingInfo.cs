/*
 * Holds one building's name, area formula and area together with its stories, and derives building
 * totals by adding up the matching value of each StoryInfo in StoryList. The DIN 277 report
 * creates one per building, passes in the usable-area result, and adds only stories that contain
 * selected rooms. As a result, every total covers just those stories.
 */
using System.Collections.Generic;

namespace Torvolio.PlugIns.Quantities.Export
{
    public class BuildingInfo
    {
        private string name;
        private string areaFormula;
        private double area;
        /// <summary>
        /// Starts empty, so every sum below is 0 until stories are added; the setter can replace
        /// the whole list.
        /// </summary>
        private List<StoryInfo> storyList = new List<StoryInfo>();

        /// <summary>
        /// Area and formula are stored as given and are never checked against StoryAreaSum.
        /// </summary>
        public BuildingInfo(string name, string areaFormula, double area)

        {
            this.name = name;
            this.areaFormula = areaFormula;
            this.area = area;
        }

        public string Name

        {
            get { return name; }
            set { name = value; }
        }
        public string AreaFormula
        {
            get { return areaFormula; }
            set { areaFormula = value; }
        }

        public double Area
        {
            get { return area; }
            set { area = value; }
        }

        public List<StoryInfo> StoryList
        {
            get { return storyList; }
            set { storyList = value; }
        }

        /// <summary>
        /// Recomputed on each read from the story areas, so it can differ from the stored Area; for
        /// example, a building area of 500 with stories of 200 and 250 gives 450 here.
        /// </summary>
        public double StoryAreaSum
        {
            get
            {
                double result = 0;
                foreach (var story in StoryList)
                {
                    result += story.Area;
                }
                return result;
            }
        }

        /// <summary>
        /// SumA, SumB and SumC each total the same-named value of every story, with no caching, so
        /// they follow later changes to the list.
        /// </summary>
        public double SumA
        {
            get
            {
                double result = 0;
                foreach (StoryInfo info in storyList)
                    result += info.SumA;
                return result;
            }
        }

        public double SumB
        {
            get
            {
                double result = 0;
                foreach (StoryInfo info in storyList)
                    result += info.SumB;
                return result;
            }
        }

        public double SumC
        {
            get
            {
                double result = 0;
                foreach (StoryInfo info in storyList)
                    result += info.SumC;
                return result;
            }
        }

        /// <summary>
        /// Totals StoryInfo.Volume over all stories.
        /// </summary>
        public double SumVolume
        {
            get
            {
                double result = 0;
                foreach (StoryInfo info in storyList)
                    result += info.Volume;
                return result;
            }
        }

        /// <summary>
        /// Totals each story's NetRoomVolume.
        /// </summary>
        public double SumVolumeNet
        {
            get
            {
                double result = 0;
                foreach (StoryInfo info in StoryList)
                    result += info.NetRoomVolume;
                return result;
            }
        }
    }
}
