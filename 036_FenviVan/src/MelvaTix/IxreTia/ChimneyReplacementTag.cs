using Torvolio.CaltaRa.Elements;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.IxreTia
{
    /// <summary>
    /// Tag of a roof-surface hole cut by a chimney whose timber is replaced: the chimney and the
    /// crease whose surface holds the hole.
    /// </summary>
    class ChimneyReplacementTag
    {
        public BaseChimney chimney;
        public BaseRoofCrease crease;
    }
}
