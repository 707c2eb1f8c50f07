/*
 * Plain settable data describing a power item by country, name, description, file and 3D object.
 */
namespace Torvolio.PlugIns.PowerPlan
{
    public class PowerItemInfo
    {
        public string Country { get; set; }
		public string Name { get; set; }
		public string Description { get; set; }
        public string File { get; set; }
        public string Object3D { get; set; }
    }
}
