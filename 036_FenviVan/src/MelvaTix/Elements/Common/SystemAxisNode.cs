using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyNcStruct.Lib3D;

namespace FenviVan.MelvaTix.Elements.Common
{
    /// <summary>
    /// Has data about wall / roof edge
    /// There is also info about the beams that end in the node 
    /// </summary>
    public class SystemAxisNode
    {
        /// <summary>
        /// Position of node
        /// </summary>
        public Vector3 nodeVector;
        /// <summary>
        /// List of ends of axes of beams
        /// </summary>
        public List<RayXYZ> beamAxList = new List<RayXYZ>();

        /// <summary>
        /// Concstructor
        /// </summary>
        /// <param name="vec">Position of node</param>
        /// <param name="ax1">End of axe of first beam</param>
        /// <param name="ax2">End of axe of second beam</param>
        public SystemAxisNode(Vector3 vec, RayXYZ ax1, RayXYZ ax2)
        {
            // A node always starts with exactly two beam axis ends. The list is public, so more
            // can be added later.
            nodeVector = vec;
            beamAxList.Add(ax1);
            beamAxList.Add(ax2);
        }
    }
}
