/*
 * Hole entry of a surface, with ValueSurCommon's fields and nothing added.
 */
namespace FenviVan.MelvaTix.IxreTia
{
    public class ValueSurHole : ValueSurCommon
    {
        public ValueSurHole(string name) : base(name)
        {
        }
    }
}
