using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;

namespace FenviVan.MelvaTix.IxreTia
{
    /// <summary>
    /// Working data of CalcRoofEdgeInfo for one edge of a roof surface: the edge, its info, its
    /// ray, the surface it belongs to, and whether it was already matched with a neighbour.
    /// </summary>
    class CREdgeInfo
    {
        public CyRoofEdge edge;
        public CyRoofEdgeInfo info;
        public RayXYZ ray;
        public CRHelpSurface parentHelp;
        public bool isTested;

        public CREdgeInfo(CyRoofEdge edge, CyRoofEdgeInfo info, RayXYZ ray, CRHelpSurface parentHelp)
        {
            this.edge = edge;
            this.info = info;
            this.ray = ray;
            this.parentHelp = parentHelp;
        }
    }
}
