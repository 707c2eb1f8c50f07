/*
 * Builds an axis along a roof edge and two cut planes, one per surface meeting at that edge.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.IxreTia
{
    class TiePieceSideCut
    {
        public Vector2 mSize;

        public TiePieceSideCut(Vector2 size)
        {
            mSize = size;
        }

        /// <summary>
        /// The axis is turned to run upward, and then the two surface normals are swapped between
        /// plane1 and plane2. Each plane point is moved near the edge midpoint, onto its own
        /// surface where possible. Returns true even when a pierced point is null and the planes
        /// keep the axis origin. Exceptions are logged and return false.
        /// </summary>
        public bool ComputeCutPlanes(CyRoofEdge edge, ref RayXYZ axis, ref PlanePN plane1, ref PlanePN plane2)
        {
            try
            {
                plane1 = null;
                plane2 = null;

                CyRoofEdgeInfo edgeInfo = edge.Info;
                axis = new RayXYZ(true, edge, edge.P2, edge);
                if (axis.Dir.z < 0)
                {
                    axis = RayXYZ.Turn180(axis);
                    plane2 = new PlanePN(axis.Org, edgeInfo.ParentSurface.GetPolygonPlane().Normal);
                    plane1 = new PlanePN(axis.Org, edgeInfo.NeighbourSurface.GetPolygonPlane().Normal);
                }
                else
                {
                    plane1 = new PlanePN(axis.Org, edgeInfo.ParentSurface.GetPolygonPlane().Normal);
                    plane2 = new PlanePN(axis.Org, edgeInfo.NeighbourSurface.GetPolygonPlane().Normal);
                }

                // Midpoint of the axis segment.
                Vector3 axisPos = axis.Org + axis.Dir * 0.5;

                // Horizontal perpendicular to the axis, scaled to 0.01, so the probe points lie
                // 0.02 to each side of the midpoint.
                Vector3 perp = Vector3.Normalize(new Vector3(-axis.Dir.y, axis.Dir.x, 0)) * 0.01;
                Vector3 perpInv = perp * -1.0;

                Vector3 p2 = axisPos + perp * 2;
                Vector3 p1 = axisPos + perpInv * 2;

                // Each probe point is pierced onto its plane with
                // Vector3.PiercingVertialWidthPlane.
                Vector3 newplanep1 = Vector3.PiercingVertialWidthPlane(p2, plane1.Point, plane1.Normal);
                Vector3 newplanep2 = Vector3.PiercingVertialWidthPlane(p1, plane2.Point, plane2.Normal);
                if (newplanep1 != null && newplanep2 != null)
                {
                    // The pierced points are kept only if each lies inside its own surface;
                    // otherwise the probes switch sides.
                    if (edgeInfo.ParentSurface.IsPointInside(newplanep1) && edgeInfo.NeighbourSurface.IsPointInside(newplanep2))
                    {
                        plane1.Point = newplanep1;
                        plane2.Point = newplanep2;
                    }
                    else
                    {
                        p2 = axisPos - perp * 2;
                        // p1 now equals axisPos + perp * 2 and p2 equals axisPos - perp * 2, so
                        // each plane is pierced from the opposite side; these results are not
                        // tested against the surfaces.
                        p1 = axisPos - perpInv * 2;
                        plane1.Point = Vector3.PiercingVertialWidthPlane(p2, plane1.Point, plane1.Normal);
                        plane2.Point = Vector3.PiercingVertialWidthPlane(p1, plane2.Point, plane2.Normal);
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(edge, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }
    }
}
