using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyRoof;

namespace FenviVan.MelvaTix.IxreTia
{
    /// <summary>
    /// Working data of CalcRoofEdgeInfo for one roof surface: whether its crease is a verge, the
    /// surface, its normal and the working data of its edges.
    /// </summary>
    class CRHelpSurface
    {
        public bool isVerge;
        public CyRoofSurface surface;
        public Vector3 normal;
        public List<CREdgeInfo> edges = new List<CREdgeInfo>();

        public CRHelpSurface(bool isVerge, CyRoofSurface surface, Vector3 normal)
        {
            this.isVerge = isVerge;
            this.surface = surface;
            this.normal = normal;
        }
    }
}
