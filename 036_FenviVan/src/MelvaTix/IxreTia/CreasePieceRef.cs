/*
 * Pairs the roof edges at the begin and end of a crease piece and reads that pair back from rafter
 * axes or graph nodes. Each lookup follows RayXYZ tags to a RafterBeamInfo and returns its
 * axisEdgeRefs. When that chain breaks, the lookup logs the error and yields null or false.
 */
using System;
using Torvolio.CyRoof;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.IxreTia
{
    class CreasePieceRef
    {
        public CyRoofEdge mEdgeOnBegin;
        public CyRoofEdge mEdgeOnEnd;

        public CreasePieceRef(CyRoofEdge eBegin, CyRoofEdge eEnd)
        {
            mEdgeOnBegin = eBegin;
            mEdgeOnEnd = eEnd;
        }

        /// <summary>
        /// A tag that is not a RafterBeamInfo leaves bri null, so the member access throws; the
        /// catch logs it and returns null.
        /// </summary>
        public static CreasePieceRef FromAxis(RayXYZ ax)
        {
            try
            {
                ab.RafterBeamInfo bri = ax.Tag as ab.RafterBeamInfo;
                return bri.axisEdgeRefs;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }

        public static CreasePieceRef FromNode(NcNode n)
        {
            try
            {
                // Reads the CreasePieceRef from RafterBeamInfo.axisEdgeRefs on the axis tag,
                // as the overload below does.
                ab.RafterBeamInfo bri = (n.Tag as RayXYZ).Tag as ab.RafterBeamInfo;
                return bri.axisEdgeRefs;
            }
            catch (Exception ex)
            {
                Logging.Log(n, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }

        /// <summary>
        /// Returns true only when edge references were found. axis is still set to the node's tag
        /// when the result is false because axisEdgeRefs is null.
        /// </summary>
        public static bool FromNode(NcNode n, out RayXYZ axis, out CreasePieceRef edRef)
        {
            axis = null;
            edRef = null;
            try
            {
                axis = n.Tag as RayXYZ;
                ab.RafterBeamInfo bri = axis.Tag as ab.RafterBeamInfo;
                edRef = bri.axisEdgeRefs;
                return (edRef != null);
            }
            catch (Exception ex)
            {
                Logging.Log(n, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }
    }
}
