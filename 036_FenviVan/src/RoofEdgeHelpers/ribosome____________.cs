/*
 * Two plain holders link roof surfaces and their edges. SurfaceHelp keeps a surface, its normal, a
 * verge flag and a list of EdgeHelp entries. Each EdgeHelp carries one edge, its info, a ray, an
 * isTested flag and a back-reference to its SurfaceHelp.
 */
using Torvolio.CyRoof;
using Torvolio.CyNcStruct.Lib3D;
using System;
using Torvolio.CyMath;
using System.Collections.Generic;
namespace RoofEdgeHelpers
{
    class EdgeHelp : Object
    {
        public SurfaceHelp parentHelp;
        public Torvolio.CyRoof.CyRoofEdge edge;
        public Torvolio.CyRoof.CyRoofEdgeInfo info;
        public Torvolio.CyNcStruct.Lib3D.RayXYZ ray;
        public bool isTested;
        public EdgeHelp(Torvolio.CyRoof.CyRoofEdge e, Torvolio.CyRoof.CyRoofEdgeInfo i, Torvolio.CyNcStruct.Lib3D.RayXYZ r, SurfaceHelp p)
        {
            this.edge = e;
            this.info = i;
            this.ray = r;
            this.parentHelp = p;
        }

    }
    class SurfaceHelp : Object
    {
        public bool isVerge;
        public Torvolio.CyRoof.CyRoofSurface surface;
        public Torvolio.CyMath.Vector3 normal;
        /// <summary>
        /// Starts empty; the EdgeHelp constructor stores its parent but does not add itself here.
        /// </summary>
        public List<EdgeHelp> edges = new List<EdgeHelp>();
        public SurfaceHelp(bool verge, Torvolio.CyRoof.CyRoofSurface sur, Torvolio.CyMath.Vector3 normal)
        {
            this.isVerge = verge;
            this.surface = sur;
            this.normal = normal;
        }

    }
}
