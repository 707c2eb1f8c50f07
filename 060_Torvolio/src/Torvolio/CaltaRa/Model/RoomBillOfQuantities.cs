/*
 * Computes surface-area totals for one room, or summed over every room in an object list, from the
 * faces of each room's volume solid. Each constructor hands a room's solid to calc. calc sorts the
 * faces by the z component of their plane normal into vertical, floor, ceiling and roof lists. It
 * then splits the vertical faces into walls and jamb walls by the edges they share with roof and
 * ceiling faces. Each list's area is added onto running totals, which the read-only properties
 * return.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;

using Torvolio.CyCatalog;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Provides summarized information ("Bill of Quantities") about a <see cref="Torvolio.CyAEC.Model.BRoom">BRoom</see>.
	/// The information is surface area.<br/>
	/// </summary>
    public class RoomBillOfQuantities
    {
        /// <summary>
        /// Holds the solid being measured; the list constructor overwrites it before each room's
        /// calc.
        /// </summary>
        private Solid m_VolumeSolid;
        private double m_WallArea;
        private double m_JambWallArea;
        private double m_CeilingsArea;
        private double m_RoofArea;
        private double m_FloorArea;
        /// <summary>
        /// Only hole contours larger than this area, less a 1e-5 tolerance, are subtracted in
        /// getPolyExarea; smaller holes stay counted as part of the face.
        /// </summary>
        private double m_Epsilon = 2.5;
        /// <summary>
        /// Initializes a new instance of the <see cref="RoomBillOfQuantities" /> class
        /// based on a room.<br/>
        /// </summary>
        public RoomBillOfQuantities( BRoom room)
        {
            m_VolumeSolid = room.VolumeSolid;
            calc();
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="RoomBillOfQuantities" /> class
        /// based on a list of objects containg a room.<br/>
        /// </summary>
        public RoomBillOfQuantities( BaseObjectCollList objList)
        {
            // Objects that are not BRoom are skipped, so a list without rooms leaves every total
            // at zero; each room's calc adds onto the totals of the rooms before it.
            foreach (IBaseObject obj in objList)
            {
                BRoom room = obj as BRoom;
                if (room != null)
                {
                    m_VolumeSolid = room.VolumeSolid;
                    calc();
                }
            }
        }

        #region helper

        /// <summary>
        /// Sums the outer contour (Contours[0]) area of each polygon and subtracts only inner
        /// contours above m_Epsilon. For example, an outer contour of 20 with holes of 3 and 1
        /// gives 20 − 3 = 17, since 1 is below 2.5. Any exception while reading contours makes the
        /// whole list count as 0.
        /// </summary>
        private double getPolyExarea(Poly3ExList list)
        {
            try
            {
                double area = 0;
                foreach (Poly3Ex poly in list)
                {
                    area += poly.Contours[0].Area;
                    for (int i = 1; i < poly.Contours.Count; i++)
                    {
                        double holeArea = poly.Contours[i].Area;
                        if (holeArea > m_Epsilon-0.00001)
                        {
                            area -= holeArea;
                        }
                    }
                }
                return area;
            }
            catch
            {
                return 0;
            }
        }
        /// <summary>
        /// True when an outer-contour edge of poly3D1 that is at least 1e-5 long and sloped at most
        /// epsilon radians from horizontal appears in poly3D2's outer contour with its end points
        /// swapped, within 1e-5, so the faces share that edge in opposite directions. The last
        /// point wraps to the first. An epsilon of 1e99 lets edges of any slope count.
        /// </summary>
        private bool IsPoly3ExOpposide(Poly3Ex poly3D1, Poly3Ex poly3D2, double epsilon)
        {
            Poly3 contour1 = poly3D1.Contours[0];
            Poly3 contour2 = poly3D2.Contours[0];
            double epsD = 0.00001;
            for (int i = 0; i < contour1.Points.Count; i++)
            {
                int next = i + 1;
                if (next >= contour1.Points.Count)
                {
                    next = 0;
                }
                Vector3 point = contour1.Points[i];
                Vector3 point2 = contour1.Points[next];
                Vector3 edge = point2 - point;
                if (Torvolio.CyMath.Util.Abs(edge.Length) < epsD) { continue; }
                double horizontalLength = Torvolio.CyMath.Util.Sqrt(edge.x * edge.x + edge.y * edge.y);
                // atan2 of rise over horizontal run gives the edge's angle to the horizontal; a
                // rise of 1 over a run of 100 gives about 0.01 rad, inside the one-degree limit of
                // about 0.01745 rad that calc passes.
                if (Torvolio.CyMath.Util.Abs(Torvolio.CyMath.Util.Atan2(edge.z, horizontalLength)) > epsilon)
                {
                    continue;
                }
                for (int j = 0; j < contour2.Points.Count; j++)
                {
                    int otherNext = j + 1;
                    if (otherNext >= contour2.Points.Count)
                    {
                        otherNext = 0;
                    }
                    Vector3 otherPoint = contour2.Points[j];
                    Vector3 otherPoint2 = contour2.Points[otherNext];
                    if (Torvolio.CyMath.Util.Abs((otherPoint2 - otherPoint).Length) < epsD) { continue; }
                    if ((point.GetDistanceTo(otherPoint2) < epsD) && (point2.GetDistanceTo(otherPoint) < epsD))
                    {
                        return true;
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Returns the first face in list that shares a reversed edge with poly3D, or null.
        /// </summary>
        private Poly3Ex isPoly3DinList(Poly3Ex poly3D, Poly3ExList list, double epsilon)
        {
            foreach (Poly3Ex polyl in list)
            {
                if (IsPoly3ExOpposide(poly3D, polyl, epsilon))
                {
                    return polyl;
                }
            }
            return null;
        }
        private void calc()
        {
            Poly3ExList list = new Poly3ExList();
            Poly3ExList listJamb = new Poly3ExList();
            Poly3ExList listFloor = new Poly3ExList();
            Poly3ExList listCeiling = new Poly3ExList();
            Poly3ExList listRoof = new Poly3ExList();
            double epsW = 0.00001;
            foreach (Poly3Ex poly3D in m_VolumeSolid.FacesPolys())
            {
                Vector3 normal = poly3D.GetPolygonPlane().Normal;
                double z = normal.z;
                // With a 1e-5 tolerance, a normal z near 0 marks a vertical face, near +1 the
                // ceiling list, near −1 the floor list, and any other positive z the roof list;
                // faces with a negative z not near −1 enter no list and count toward no total.
                if (Math.Abs(z) < epsW)
                {
                    list.Add(poly3D);
                }
                else if (Math.Abs(z - 1) < epsW)
                {
                    listCeiling.Add(poly3D);
                }
                else if (Math.Abs(z + 1) < epsW)
                {
                    listFloor.Add(poly3D);
                }
                else if (z > epsW)
                {
                    listRoof.Add(poly3D);
                }
            }
			
            // One degree in radians, the slope limit for a vertical face's edge shared with a roof
            // face.
            double epsilon = Math.PI / 180;

            Poly3ExList listW = new Poly3ExList();
            foreach (Poly3Ex poly3D in list)
            {
                // A vertical face becomes a jamb wall only if one of its near-horizontal edges is
                // shared with a roof face and none of its edges, of any slope, is shared with a
                // ceiling face; all other vertical faces stay walls.
                bool added = false;
                if (isPoly3DinList(poly3D, listRoof, epsilon) != null)
                {
                    if (isPoly3DinList(poly3D, listCeiling, 1e99) == null)
                    {
                        listJamb.Add(poly3D);
                        added = true;
                    }
                }
                if (!added)
                {
                    listW.Add(poly3D);
                }
            }

            list = listW;

            // Totals are added to, not assigned, which is how the list constructor sums the areas
            // of all its rooms.
            m_WallArea += getPolyExarea(list);
            m_CeilingsArea += getPolyExarea(listCeiling);
            m_FloorArea += getPolyExarea(listFloor);
            m_JambWallArea += getPolyExarea(listJamb);
            m_RoofArea += getPolyExarea(listRoof);
        }
        #endregion helper

        #region auto properties

        /// <summary>
        /// Gets the wall area.<br/>
        /// </summary>
        public double AreaWall
        {
            get { return m_WallArea; }
        }

        /// <summary>
        /// Gets the ceiling area.<br/>
        /// </summary>
        public double AreaCeilings
        {
            get { return m_CeilingsArea; }
        }

        /// <summary>
        /// Gets the floor area.<br/>
        /// </summary>
        public double AreaFloor
        {
            get { return m_FloorArea; }
        }

        /// <summary>
        /// Gets the jamb wall area.<br/>
        /// </summary>
        public double AreaJambWall
        {
            get { return m_JambWallArea; }
        }

        /// <summary>
        /// Gets the roof area.<br/>
        /// </summary>
        public double AreaRoof
        {
            get { return m_RoofArea; }
        }
        #endregion auto properties
    }
}
