/*
 * Groups one story's RoofValues under its name; GetRoofEdgeList fills objects after creating the
 * entry.
 */
namespace FenviVan.MelvaTix.IxreTia
{
    using System.Collections.Generic;

    public class StoryWithRoofElements
    {
        public string name = "";
        public List<RoofValues> objects = new List<RoofValues>();

        public StoryWithRoofElements(string name)
        {
            this.name = name;
        }
    }
}
