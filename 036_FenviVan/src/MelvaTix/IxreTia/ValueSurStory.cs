/*
 * Report entry for one story: its name and a roofs list that starts empty.
 */
namespace FenviVan.MelvaTix.IxreTia
{
    using System.Collections.Generic;

    public class ValueSurStory
    {
        public string name = "";
        public List<ValueSurRoof> roofs;

        public ValueSurStory(string name)
        {
            this.roofs = new List<ValueSurRoof>();
            this.name = name;
        }
    }
}
