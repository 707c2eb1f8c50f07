/*
 * Works out which parts of a set of planar 3D faces remain visible when the scene is viewed
 * straight down the z axis. Callers register faces through the AddFace overloads into the shared
 * faceList; Compute then tessellates every face and wraps each triangle with its bounding box and
 * its XY footprint at z = 0. It sorts the triangles by top z and compares each triangle with every
 * other one whose box overlaps it, using 2D polygon intersection, union and difference. The
 * surviving footprint pieces collect on the owning face, and each face's pieces are unioned and
 * projected vertically back onto that face's plane as VisibleSurface results carrying the caller's
 * tag.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace FenviVan.MelvaTix.Tools.VisualSurfaceDectetion
{
    public class VisibleSurfaceDetectionCpp
    {
        /// <summary>
        /// XY tolerance for the bounding-box overlap test: boxes that only touch, or overlap by
        /// less than this, count as disjoint.
        /// </summary>
        private const double cf = 0.000001;

        /// <summary>
        /// One registered face: its outline, its plane, its triangulation and the visible footprint
        /// pieces that Compute gathers for it.
        /// </summary>
        class Face
        {

            /// <summary>
            /// Opaque caller value copied unchanged into every VisibleSurface made for this face.
            /// </summary>
            public object tag;
            public Poly3Ex border3D; // global 3D coords
            /// <summary>
            /// Plane used to lift footprints back to 3D and to test which of two triangles is on
            /// top.
            /// </summary>
            public PlanePN plane;
            public Plane planeGlobal;
            public Triangle3List triList = new Triangle3List();
            /// <summary>
            /// Visible footprint pieces in XY, appended by Compute for each triangle of this face
            /// that it processes.
            /// </summary>
            public Triangle2List visTriList = new Triangle2List();
            public List<Poly3Ex> visPoly2ExList = new List<Poly3Ex>();

            public Face(Poly3Ex border3D, Plane plane, Plane planeGlobal, object tag)
            {

                this.tag = tag;
                this.border3D = border3D;
                // Builds the point-normal plane from the point Normal * D and the same normal.
                this.plane = new PlanePN(plane.Normal * plane.D, plane.Normal);
                this.planeGlobal = planeGlobal;

            }

            /// <summary>
            /// Length of the segment projected onto the XY plane; z is ignored.
            /// </summary>
            private double DistanceXY(Vector3 p1, Vector3 p2)
            {
                double dx = p2.x - p1.x;
                double dy = p2.y - p1.y;
                return Math.Sqrt(dx*dx + dy*dy);
            }

            /// <summary>
            /// Fills triList with the face's triangles, each tagged with this face so that
            /// TriangleBox.ParentFace can find its owner.
            /// </summary>
            public void Tessel()
            {
                try
                {
                Triangle3List kk = Torvolio.CyVisu.Tesselator.Tesselate(border3D);
                triList = new Triangle3List();
                foreach (Triangle3 tri in kk)
                {
                    // Drops triangles that collapse in top view, for example
                    // (0,0,0),(0,0,5),(1,0,0), whose first edge has XY length 0; such triangles
                    // have no footprint to hide or show.
                    if (DistanceXY(tri.p1, tri.p2) < 0.00001) continue;
                    if (DistanceXY(tri.p2, tri.p3) < 0.00001) continue;
                    if (DistanceXY(tri.p3, tri.p1) < 0.00001) continue;
                    tri.Tag = this;
                    triList.Add(tri);
                }
                }
                catch { triList.Clear(); }
            }


        }

        /// <summary>
        /// Pairs a triangle with its 3D bounding box and its flattened XY footprint, which is the
        /// form used by every polygon Boolean operation in Compute.
        /// </summary>
        class TriangleBox
        {
            public Triangle3 tri;
            public BBox3 box;
            public bool isHidden = false;
            /// <summary>
            /// Footprint of the triangle at z = 0; its area is also the reference for deciding
            /// whether an overlap covers this whole triangle.
            /// </summary>
            public Poly3 p2ex;
            public TriangleBox(Triangle3 tri)
            {
                this.tri = tri;
                box = tri.GetBBox();

                p2ex = new Poly3();
                p2ex.Points.Add(new Vector3(tri.p1.x, tri.p1.y, 0));
                p2ex.Points.Add(new Vector3(tri.p2.x, tri.p2.y, 0));
                p2ex.Points.Add(new Vector3(tri.p3.x, tri.p3.y, 0));
            }

            /// <summary>
            /// Sort key: the highest z of the triangle.
            /// </summary>
            public double MaxZ { get { return box.max.z; } }

            public Face ParentFace
            {
                get { return tri.Tag as Face; }
            }
            /// <summary>
            /// Builds a new one-element list around the footprint on every call, since the Boolean
            /// operations take lists.
            /// </summary>
            public Poly3List TriPolyList
            {
                get
                {
                    Poly3List l = new Poly3List();
                    l.Add(p2ex);
                    return l;
                }
            }
        }
        
        /// <summary>
        /// All faces registered so far; Compute reads them and writes into their triList and
        /// visPoly2ExList.
        /// </summary>
        List<Face> faceList = new List<Face>();

        public VisibleSurfaceDetectionCpp()
        {  }

        #region "Add Face"

        public void AddFace(Poly3Ex polyEx, object tag)
        {
            // The plane is taken from the polygon itself and no global plane is stored.
            faceList.Add(new Face(polyEx, polyEx.GetPolygonPlane(), null, tag));
        }

        public void AddFace(Poly3Ex polyEx, Plane plane, Plane planeGlobal, object tag)
        {
            faceList.Add(new Face(polyEx, plane, planeGlobal, tag));
        }

        /// <summary>
        /// Adds flat faces at height zCoord from 2D polygons. Invalid contours, and polygons left
        /// with no contours, are removed from the caller's list itself.
        /// </summary>
        public void AddFace(List<Poly2Ex> poly2exList, double zCoord, object tag)
        {
            if (poly2exList == null) return;
            // Each removal is followed by stepping the index back one, so the element that moves
            // into the freed slot is still checked.
            for (int i = 0; i < poly2exList.Count; i++)
            {
                Poly2Ex pe = poly2exList[i];
                for (int j = 0; j < pe.Contours.Count; j++)
                {
                    Poly2 p = pe.Contours[j];
                    if (!p.IsValid)
                    {
                        pe.Contours.Remove(p);
                        j--;
                    }
                }
                if (pe.Contours.Count == 0)
                {
                    poly2exList.Remove(pe);
                    i--;
                }
            }

            foreach (Poly2Ex p2 in poly2exList)
            {
                // Lifts the 2D polygon to z = zCoord; contours are checked again because they can
                // be invalid as 3D polygons.
                Poly3Ex pex = new Poly3Ex(p2, zCoord);
                for (int i = 0; i < pex.Contours.Count; i++)
                {
                    Poly3 p = pex.Contours[i];
                    if (!p.IsValid)
                    {
                        pex.Contours.Remove(p);
                        i--;
                    }
                }

                // Faces with an area of 0.00001 or less are not added.
                if (pex.Area > 0.00001)
                    AddFace(pex, tag);
            }
        }
        #endregion "Add Face"

        #region "Static Methods"

        /// <summary>
        /// Compares only the x and y extents of the two boxes. For example, with f1.max.x = 1 and
        /// f2.min.x = 1, 1 &lt; 1.000001, so the result is false.
        /// </summary>
        private bool OverlapsXY(TriangleBox f1, TriangleBox f2)
        {
            // bbox xy plane intersection - EPS
            if (f1.box.max.x < f2.box.min.x + cf) return false;
            if (f1.box.max.y < f2.box.min.y + cf) return false;
            if (f1.box.min.x > f2.box.max.x - cf) return false;
            if (f1.box.min.y > f2.box.max.y - cf) return false;

            return true;
        }

        /// <summary>
        /// Vertical projection: each point keeps its x and y and takes the z of plane p where the
        /// vertical line through it crosses the plane.
        /// </summary>
        private static Poly3 ProjectToPlane(PlanePN p, Poly3 poly)
        {
            Poly3 poly3 = new Poly3();
            foreach (Vector3 v in poly.Points)
            {
                poly3.Points.Add(p.Intersection(v, v + Vector3.unitZ));
            }
            poly3.Closed = poly.Closed;
            return poly3;
        }

        private static Poly3Ex ProjectToPlane(PlanePN p, Poly3Ex polyex)
        {
            Poly3Ex poly3ex = new Poly3Ex();
            foreach (Poly3 cont in polyex.Contours)
            {
                Poly3 poly3 = new Poly3();
                foreach (Vector3 v in cont.Points)
                {
                    poly3.Points.Add(p.Intersection(v, v + Vector3.unitZ));
                }
                poly3.Closed = cont.Closed;

                poly3ex.Contours.Add(poly3);
            }

            return poly3ex;
        }

        /// <summary>
        /// Same vertical projection for 2D contours, which are first turned into 3D points; Compute
        /// uses it to put merged footprints back on their face.
        /// </summary>
        private static Poly3Ex ProjectToPlane(PlanePN p, Poly2Ex polyex)
        {
            Poly3Ex poly3ex = new Poly3Ex();
            foreach (Poly2 cont in polyex.Contours)
            {
                Poly3 poly3 = new Poly3();
                foreach (Vector2 v2 in cont.Points)
                {
                    Vector3 v = new Vector3(v2);
                    v = p.Intersection(v, v + Vector3.unitZ);
                    poly3.Points.Add(v);
                }
                poly3.Closed = cont.Closed;

                poly3ex.Contours.Add(poly3);
            }

            return poly3ex;
        }

        /// <summary>
        /// True as soon as one point lies more than 0.000001 above plane p1 on the same vertical
        /// line. For example, a point at z = 2 over a horizontal p1 at z = 1 gives 2 &gt; 1.000001,
        /// so the result is true. Points whose vertical line gives no intersection are skipped.
        /// </summary>
        private static bool IsInFront(PlanePN p1, Poly3 poly)
        {
            foreach (Vector3 v in poly.Points)
            {
                Vector3 v1 = p1.Intersection(v, v + Vector3.unitZ);
                if ((v1 != null) && (v.z > v1.z + 0.000001 ))
                {
                    // p2 is infront of p1
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// projects polygon p3 onto plane p2 and checks whether any of its points lies above plane p1
        /// </summary>
        private static bool IsInFront(PlanePN p1, PlanePN p2, Poly3 p3)
        {
            // The overlap piece lies at z = 0, so it is first lifted onto the second triangle's
            // plane to get that triangle's real heights over the shared region.
            Poly3 polyP2 = ProjectToPlane(p2, p3);
        
            return IsInFront(p1, polyP2);
        }

        #endregion

        /// <summary>
        /// Runs the whole detection over the current faceList and returns the visible surfaces. Any
        /// exception thrown during the run gives an empty list.
        /// </summary>
        public List<VisibleSurface> Compute()
        {
            try
            {
            List<VisibleSurface> vsList = new List<VisibleSurface>();

            // Create triangulated 3D bounding box list.
            List<TriangleBox> triBBoxList = new List<TriangleBox>();

            foreach (Face face in faceList)
            {
                // All faces are tessellated again on each call, so triList reflects the current
                // outlines.
                face.Tessel();
            }

            // begin create list triBBoxList
            foreach (Face face in faceList)
            {
                foreach (Triangle3 tri in face.triList)
                {
                    triBBoxList.Add(new TriangleBox(tri));
                }
            }
            // end create list triBBoxList

            // triangular list is sorted by the z coordinate of the upper BBox-Point for the Z-position sort.
            // Begin Shell sort method: 
            int cnt = triBBoxList.Count;
            // Gaps halve down to 1; for 5 triangles the passes use gaps 2 and then 1, which leaves
            // the list in ascending MaxZ order.
            for (int gap = cnt / 2; gap > 0; gap /= 2)
            {
                for (int j = gap; j < cnt; j++)
                {
                    for (int i = j - gap; i >= 0 && triBBoxList[i].MaxZ > triBBoxList[i + gap].MaxZ; i -= gap)
                    {
                        int ip = i + gap;
                        TriangleBox tp = triBBoxList[i];
                        triBBoxList[i] = triBBoxList[ip];
                        triBBoxList[ip] = tp;
                    }
                }
            }
            // End Shell sort method

            for (int i = 0; i < cnt; i++)
            {
                // Each triangle in turn is the one whose visible footprint is worked out for its
                // parent face.
                TriangleBox bbFront = triBBoxList[i];
                if (!bbFront.isHidden)
                {
                    // Overlap pieces that cover the whole footprint of another triangle which does
                    // not rise above this triangle's plane; they later become holes.
                    Poly3List triP2ExListIntersectedFront = new Poly3List();
                    // Footprints of other triangles that do not rise above this triangle's plane
                    // within at least one overlap piece; they are unioned and subtracted from this
                    // triangle's footprint.
                    Poly3List visList = new Poly3List();

                    // determination of the visible triangles
                    for (int j = 0; j < cnt; j++)
                    {
                        TriangleBox bbBehind = triBBoxList[j];

                        if (!bbBehind.isHidden)

                            if (i != j)
                                if (OverlapsXY(bbFront, bbBehind))
                                {
                                    // XY overlap of the two footprints; a null or empty result
                                    // means they only share a box region.
                                    Poly3List polyList = Torvolio.CyRoof.Poly3W.Intersection(bbFront.TriPolyList, bbBehind.TriPolyList);

                                    if (polyList!=null && polyList.Count > 0)
                                    {
                                        // if the both planes are coincident, the triangles will be all equal,
                                        // but the the bbox of the second triangle is SMALLER => the first triangle is
                                        // the back one. and has to be ignored, because he is relieved in pass C, even
                                        // if the both planes not really coincident!
                                        if (Math.Abs(polyList[0].Area - bbBehind.p2ex.Area) < 1e-12 &&
                                            !IsInFront(bbFront.ParentFace.plane, bbBehind.ParentFace.plane, polyList[0]))
                                        {

                                            // Only the first overlap piece is tested here, and it
                                            // is used only when its area matches the whole
                                            // footprint of the other triangle within 1e-12.
                                            triP2ExListIntersectedFront.Add(polyList[0]);
                                        }

                                        // if the both planes are NOT coincident, the triangles may be equal !
                                        // Now compute the visible part of the back triangle !
                                        foreach (Poly3 Tris in polyList)
                                        {
                                            // The loop stops at the first overlap piece where the
                                            // other triangle stays on or under this triangle's
                                            // plane, so that triangle's footprint is added at most
                                            // once for this pair.
                                            if (!IsInFront(bbFront.ParentFace.plane, bbBehind.ParentFace.plane, Tris))
                                            {
                                                if (Math.Abs(bbBehind.p2ex.Area) < 1e-12)
                                                {
                                                    break; // this triangle is a degenerated polygon with area = 0
                                                }

                                                // The other triangle's whole footprint is added, not
                                                // just the overlap piece.
                                                visList.Add(bbBehind.p2ex);
                                                break;
                                            }
                                        }
                                    }
                                }
                    }

                    if (visList.Count > 0)
                    {
                        if (visList.Count > 1)
                        {
                        // Merging first avoids subtracting overlapping footprints more than once.
                        visList = Torvolio.CyRoof.Poly3W.Union(visList);
                        }

                        if (visList != null)
                        {
                            // detect the VISIBLE areas (=DIFFERENCE of the triangle - triangle intersection)
                            foreach (Poly3 p in visList)
                            {


                                // Subtracts the whole merged list from this triangle's footprint;
                                // the loop variable p is not used in the call.
                                Poly3List diffPolys = Torvolio.CyRoof.Poly3W.Difference(bbFront.p2ex, visList);

                                if (diffPolys != null && diffPolys.Count > 0)
                                {
                                    if (triP2ExListIntersectedFront.Count > 0)
                                    {
                                        {
                                            foreach (Poly3 poly in diffPolys)
                                            {
                                                if (Math.Abs(poly.Area) > 1e-12)
                                                {
                                                    // Counts how many fully covered pieces end up as
                                                    // holes in this difference piece.
                                                    int kHoles = 0;
                                                    Poly3Ex polyExWithHoles = new Poly3Ex(poly);

                                                    foreach (Poly3 hole in triP2ExListIntersectedFront)
                                                    {
                                                        Poly3List TheEquals = new Poly3List();
                                                        TheEquals.Add(poly);
                                                        Poly3List polyList2 = new Poly3List();
                                                        polyList2.Add(hole);
                                                        // The covered piece becomes a hole only if its
                                                        // overlap with the difference piece has the full
                                                        // area of the piece, which means it lies wholly
                                                        // inside.
                                                        Poly3List InterSecOf_Equals_And_TheReal_Hole = Torvolio.CyRoof.Poly3W.Intersection(TheEquals, polyList2);

                                                        // iff one and the same area has got TWO triangles taged as equal,
                                                        // only add the first one to the holes.
                                                        if (InterSecOf_Equals_And_TheReal_Hole != null && InterSecOf_Equals_And_TheReal_Hole.Count > 0 && Math.Abs(InterSecOf_Equals_And_TheReal_Hole[0].Area - hole.Area) < 1e-12)
                                                        {
                                                            polyExWithHoles.AddHole(hole);
                                                            kHoles++;
                                                        }
                                                    }

                                                    // Without holes the piece is stored as it is; with
                                                    // holes it is tessellated so that only triangles
                                                    // outside the holes remain.
                                                    if (kHoles == 0)  
                                                    {
                                                        bbFront.ParentFace.visPoly2ExList.Add(polyExWithHoles);
                                                    }
                                                    else
                                                    {
                                                        Triangle3List triList = Torvolio.CyVisu.Tesselator.Tesselate(polyExWithHoles);
                                                        if (triList != null && triList.Count > 0)
                                                        {
                                                            foreach (Triangle3 t3 in triList)
                                                            {
                                                                // Triangles of area 1e-10 or less from the
                                                                // tessellation are dropped.
                                                                if (Math.Abs(t3.Area) > 0.0000000001)
                                                                {
                                                                    bbFront.ParentFace.visPoly2ExList.Add(new Poly3Ex(t3.CreatePolygon()));
                                                                }
                                                            }
                                                        }
                                                    }

                                                }
                                            }
                                        }
                                    }
                                    else // (triP2ExListIntersectedFront.Count <= 0)
                                    {
                                        // With no fully covered pieces, every difference piece of
                                        // area above 1e-12 is stored directly.
                                        foreach (Poly3 poly in diffPolys)
                                        {
                                            if (Math.Abs(poly.Area) > 1e-12)
                                            {
                                                bbFront.ParentFace.visPoly2ExList.Add(new Poly3Ex(poly));
                                            }
                                        }
                                    }
                                }
                            }
                        }

                    }
                    else // (visList.Count <= 0)
                    {
                        // No other triangle qualified for subtraction, so the whole footprint is
                        // the starting point.
                        Poly3Ex polyExWithHoles = new Poly3Ex(bbFront.p2ex);
                        // Fully covered pieces are cut out as holes and the rest is tessellated;
                        // with none of them, the whole footprint is stored.
                        if (triP2ExListIntersectedFront.Count > 0)
                        {

                            { 
                                // remove all triangles which are totally hidden by one or more from the front
                                foreach (Poly3 poly in triP2ExListIntersectedFront)
                                {
                                    polyExWithHoles.AddHole(poly);
                                }

                                Triangle3List triList = Torvolio.CyVisu.Tesselator.Tesselate(polyExWithHoles);
                                if (triList != null && triList.Count > 0)
                                {
                                    foreach (Triangle3 t3 in triList)
                                    {
                                        if (Math.Abs(t3.Area) > 0.0000000001)
                                        {
                                            bbFront.ParentFace.visPoly2ExList.Add(new Poly3Ex(t3.CreatePolygon()));
                                        }
                                    }
                                }
                            
                            }
                        }
                        else
                        {
                            bbFront.ParentFace.visPoly2ExList.Add(polyExWithHoles);
                        }
                    }
                }
            }

            foreach (Face face in faceList)
            {
                if (face.visPoly2ExList.Count >= 1)
                {
                    List<Poly2Ex> poly2ExList2 = new List<Poly2Ex>();
                    foreach (Poly3Ex poly3ex in face.visPoly2ExList)
                    {
                        // Only the outer contour's area is checked, so a piece of area 1e-10 or
                        // less is skipped even if it has holes.
                        if (Math.Abs(poly3ex.Contours[0].Area) > 0.0000000001)
                        {
                            // erase short lines
                            // else there were lines (areas) attached to the surface with a thickness greater zero !!!
                            poly2ExList2.Add(new Poly2Ex(poly3ex));
                        }
                    }

                    // Joins the scattered triangle pieces of one face into larger polygons before
                    // they are lifted back to 3D.
                    List<Poly2Ex> polyUnion1 = VisibleSurface.Union(poly2ExList2);

                    if (polyUnion1 != null && polyUnion1.Count > 0)
                    {
                        foreach (Poly2Ex poly1 in polyUnion1)
                        {
                            // Vertical projection onto the face plane gives each merged XY polygon
                            // the heights of the face again.
                            Poly3Ex polyExRGlobal = ProjectToPlane(face.plane, poly1);
                            if (polyExRGlobal != null)
                            {
                                // One VisibleSurface is made for each merged polygon, so a single
                                // face can produce several results that share the same tag.
                                vsList.Add(new VisibleSurface(face.tag, polyExRGlobal));
                            }
                        }
                    }

                   
                }
            }
            
            return vsList;
            }
            catch
            {
                return new List<VisibleSurface>();
            }
        }
    }
}
