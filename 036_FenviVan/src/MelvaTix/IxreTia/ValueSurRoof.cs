/*
 * Report entry for one roof: its name, its story's name and the ValueSurCommon entries of its
 * surfaces, starting empty.
 */
namespace FenviVan.MelvaTix.IxreTia
{
    using System.Collections.Generic;

    public class ValueSurRoof
    {
        public string name = "";
        public string story = "";
        public List<ValueSurCommon> surfaces;

        public ValueSurRoof(string name, string story)
        {
            this.surfaces = new List<ValueSurCommon>();
            this.name = name;
            this.story = story;
        }
    }
}
