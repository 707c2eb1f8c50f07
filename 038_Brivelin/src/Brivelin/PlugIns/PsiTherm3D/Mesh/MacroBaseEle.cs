/*
 * Defines the shared base for 3D macro mesh elements. Each element is a polyhedron whose faces are
 * lists of indices into a MacroMesh coordinate array. The class serializes the material id and
 * node indices, and rebuilds a MacroSolid from faces once degenerate indices are removed. It tests
 * points, edges and triangles against the face polygons of a super element, sets boundary flag
 * bits on mesh nodes, fan-triangulates faces into a renderable Solid, and cuts a polyhedron into
 * tetrahedra. Subclasses supply GetFaces and most boundary, visualization and cutting overrides,
 * whose base versions return null, 0, false or do nothing. Tetrahedral cutting runs
 * CutUpBaseTetraeder, then CutUpBaseTetraeder_OLD_2, then CutUpBaseTetraeder2, which peels
 * tetrahedra off node-adjacency lists (MeshLineList) and falls back to a walk over face node rings
 * when peeling does not finish. Many methods reach the mesh through
 * parent.ParentDetail.DataMacroMesh, which the deserialization constructor does not restore.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Brivelin.PrilaZo;

using Brivelin.CyMath;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Collections;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu.Primitives;
using Brivelin.CySolid;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using System.Runtime.Serialization;

namespace Brivelin.PlugIns.PsiTherm3D.Mesh
{
    //--------------------------------------------------------------------------------------
    // Base Element for 3D Polyhedra
    //--------------------------------------------------------------------------------------
    [Serializable]
    public abstract class MacroBaseEle : ISerializable
    {
        #region -------------------------------------------- Attributes --------------------------------------------
        /// <summary>
        /// Material identifier; in this class it is only written and read by serialization.
        /// </summary>
        public int matID;
        /// <summary>
        /// Indices into MacroMesh.coords. The plane-match helpers index mesh.coords with every
        /// entry, so each must be a valid index of the mesh passed to them; serialized under the
        /// key "nodes".
        /// </summary>
        public int[] nodes;
        /// <summary>
        /// Owning super element. CleanupSolid passes it to the new MacroSolid, and the short-edge
        /// and tetra-cutting methods reach the mesh through it. It is not serialized, so a
        /// deserialized instance has it null until a caller assigns it.
        /// </summary>
        public ISuperElement3D parent;
        /// <summary>
        /// Internal constants with values 0, 1 and 2; nothing in this class reads them.
        /// </summary>
        internal const int fi = 0;
        internal const int fj = 1;
        internal const int fk = 2;
        // nur transient
        public int globalInd = -1;
        #endregion
        #region -------------------------------------------- Constructors ------------------------------------------
        /// <summary>
        /// Stores only the parent; matID stays 0 and nodes stays null until a subclass or caller
        /// assigns them.
        /// </summary>
        public MacroBaseEle(ISuperElement3D parent)
        {
            this.parent = parent;
        }
        #endregion
        #region -------------------------------------------- Serialization & De-serialization --------------------
        /// <summary>
        /// Both reads share one try block, so if reading matID throws, nodes is never read and
        /// stays null. Any exception from a missing or mistyped entry is swallowed, leaving the
        /// fields at their defaults. parent is not restored here.
        /// </summary>
        protected MacroBaseEle(SerializationInfo info, StreamingContext context)
        {
            try
            {
                this.matID = (int)info.GetValue("matID", typeof(int));
                this.nodes = (int[])info.GetValue("nodes", typeof(int[]));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Writes exactly the two keys the deserialization constructor reads. An override that
        /// calls this base version keeps the two sides matching.
        /// </summary>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("matID", matID);
            info.AddValue("nodes", nodes);
        }
        #endregion
        #region -------------------------------------------- Public Methods ----------------------------------------
        #region -------------------------------------------- Abstract/Virtual Methods ------------------------------
        /// <summary>
        /// Base version does nothing; subclasses that derive their nodes array from their faces
        /// override it.
        /// </summary>
        public virtual void CreateNodesFromFaces()
        {
        }
        #endregion
        #region -------------------------------------------- Common Methods ----------------------------------------
        /// <summary>
        /// Returns true when no face needed cleanup, with msol left null. Returns false when fewer
        /// than four faces survive, since four is the minimum for a closed polyhedron. With four or
        /// more cleaned faces msol is a new solid built from them.
        /// </summary>
        internal virtual bool CleanupSolid(out MacroSolid msol)
        {
            // The out parameter must be assigned on every path, and the two early returns leave it
            // null.
            msol = null;
            // A null result means no face had a repeated consecutive index or a negative index, so
            // the existing element needs no replacement.
            var msfaces = CleanupFaces();
            if (msfaces == null)
            {
                return true;
            }
            if (msfaces.Length < 4)
            {
                return false;
            }
            // BeginFaces, AddFace and EndFaces bracket the construction. Each cleaned index list
            // is passed in the order CleanupFaces produced it.
            msol = new MacroSolid(parent);
            msol.BeginFaces();
            for (int i = 0; i < msfaces.Length; i++)
            {
                msol.AddFace(msfaces[i].indexList);
            }
            msol.EndFaces();
            return true;
        }

        internal MacroSolidSurface[] CleanupFaces()
        {
            // GetFaces must be overridden to return a non-null array; the base version returns
            // null and the foreach below would throw on it.
            MacroSolidSurface[] faces = GetFaces();
            // Cleanup of the faces. remove double nodes
            bool bErr = false;
            foreach (MacroSolidSurface face in faces)
            {
                // Compares each index with the next one cyclically, so the last index is checked
                // against the first. The loop stops as soon as a problem is found, and the outer
                // break then ends the scan.
                for (int i = 0, cnt = face.indexList.Length; i < cnt && !bErr; i++)
                {
                    if (face.indexList[i] == face.indexList[(i + 1) % cnt] || face.indexList[i] < 0)
                    {
                        bErr = true;
                    }
                }
                if (bErr)
                {
                    break;
                }
            }
            // When every face passed the check, the faces are left untouched and null tells
            // CleanupSolid that nothing changed.
            if (!bErr)
            {
                return null;
            }
            // The second pass builds new MacroSolidSurface objects rather than editing the
            // originals. It drops any index equal to its cyclic successor, and any negative index.
            // Example [5,5,7,9]: index 0 (5) equals the next 5 and is dropped; 5 and 7 and 9 are
            // kept; the closing 9-to-5 pair is kept, giving [5,7,9].
            var lst = new List<MacroSolidSurface>();
            foreach (MacroSolidSurface face in faces)
            {
                int cnt = face.indexList.Length;
                List<int> lst1 = new List<int>();
                for (int i = 0; i < cnt; i++)
                {
                    if (face.indexList[i] != face.indexList[(i + 1) % cnt] && face.indexList[i] > -1)
                    {
                        lst1.Add(face.indexList[i]);
                    }
                }
                // A face left with fewer than three indices cannot bound area and is dropped
                // entirely. For example [3,3,3] loses all three entries.
                if (lst1.Count >= 3)
                {
                    lst.Add(new MacroSolidSurface(lst1.ToArray()));
                }
            }
            return lst.ToArray();
        }
        #endregion
        #region -------------------------------------------- Boundary Methods --------------------------------------
        /// <summary>
        /// Base version changes nothing and returns 0; subclasses with boundary faces override it.
        /// </summary>
        public virtual int SetBoundaryFaceInfos(Poly3ExList superEleFaces)
        {
            return 0;
        }

        /// <summary>
        /// Same base behaviour as the list overload: no change, returns 0.
        /// </summary>
        public virtual int SetBoundaryFaceInfos(MacroSolidSurface[] faces)
        {
            return 0;
        }

        /// <summary>
        /// Requires poly.Tag to be a Poly3Ex whose own Tag holds its Plane. The IsPointOnPolyEx,
        /// IsEdgeOnPolyEx and IsTriangleOnPolyEx methods set up exactly that chain on the polygon
        /// they return. A null poly or a face without a plane yields false.
        /// </summary>
        protected bool ValidateBoundNormals(Poly3 poly, MacroSolidSurface face, MacroMesh mesh)
        {
            if (poly == null)
            {
                return false;
            }
            // Ueberpruefung, ob die Normalen der 2 Faces uebereinstimmen
            var polyPlane = ((Poly3Ex)poly.Tag).Tag as Plane;
            Plane facePlane = face.GetPlane(mesh);
            if (facePlane != null)
            {
                // The dot product must be positive, so opposite normals (dp near -1) are rejected
                // even though they are parallel.
                double dp = Vector3.DotProduct(polyPlane.Normal, facePlane.Normal);
                if (dp > 0)
                {
                    // Together with dp > 0 this accepts dp in (0.9999, 1.0001). For unit normals
                    // that means an angle below about 0.81 degrees, since cos(0.81 degrees) is
                    // about 0.9999.
                    if (Math.Abs(Math.Abs(dp) - 1.0) < 1e-04)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Walks every polygon edge, including the closing edge from the last point back to the
        /// first, with a tolerance of 0.00005. A polygon with no points returns false.
        /// </summary>
        protected bool IsPointOnBorder(Vector3 pt, Poly3 poly)
        {
            for (int i = 0; i < poly.Points.Count; i++)
            {
                int j = (i + 1) % poly.Points.Count;
                Vector3 p1 = poly.Points[i];
                Vector3 p2 = poly.Points[j];
                if (Vector3.OnLineSegment(pt, p1, p2, 0.00005))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Sets flag bits on the type of each node of the face. Bit 2 goes on every node. Bit 8
        /// goes on nodes whose coordinate equals a polygon vertex. Bit 16 goes on nodes that are
        /// not vertices but lie on a polygon edge. Bits are only ORed in and never cleared, so
        /// repeating the call for the same face adds nothing new.
        /// </summary>
        internal void SetBoundaryNodes(MacroMesh mesh, MacroSolidSurface face, Poly3 poly)
        {
            foreach (int idx in face.indexList)
            {
                MeshNode mn = mesh.coords[idx];
                if (!FlagSet.AnyFlagsSet(mn.type, 2))
                {
                    mn.type |= 2;
                }
                // Nodes already marked 8 by an earlier call skip the vertex search.
                if (!FlagSet.AnyFlagsSet(mn.type, 8))
                {
                    foreach (Vector3 pt in poly.Points)
                    {
                        if (MeshGenerator3D.IsPointEqual(mn.coord, pt))
                        {
                            mn.type |= 8;
                            break;
                        }
                    }
                }
                // The edge test runs only for nodes without bit 8, so within one call a node that
                // coincides with a polygon vertex gets 8 rather than 16.
                if (!FlagSet.AnyFlagsSet(mn.type, 8))
                {
                    if (IsPointOnBorder(mn.coord, poly))
                    {
                        mn.type |= 16; // Knoten, liegt auf der Schnittgeraden mit dem polygon
                    }
                }
            }
        }

        /// <summary>
        /// Returns -1, meaning no matching super-element polygon; RemoveShortEdges then skips its
        /// plane lookup for every boundary face.
        /// </summary>
        public virtual int GetBoundarySuperElementPolyIndex(int boundFaceIndex)
        {
            return -1;
        }

        /// <summary>
        /// Base element has no boundary polygons; callers must handle null.
        /// </summary>
        public virtual List<Poly3> GetBoundaryFacePolys()
        {
            return null;
        }

        /// <summary>
        /// Base element has no boundary surfaces; callers must handle null.
        /// </summary>
        public virtual List<MacroSolidSurface> GetBoundarySurfaces()
        {
            return null;
        }
        #endregion
        #region -------------------------------------------- Virtual Methods ---------------------------------------
        /// <summary>
        /// Base returns null; CleanupFaces, CleanupSolid and CalcVolume all depend on an override
        /// that returns a real array.
        /// </summary>
        public virtual MacroSolidSurface[] GetFaces()
        {
            return null;
        }

        /// <summary>
        /// Base answer is false; subclasses that know their node positions override it.
        /// </summary>
        public virtual bool HasNodeOnBorderEdge(MacroMesh mesh)
        {
            return false;
        }

        /// <summary>
        /// Base answer is false; overridden like HasNodeOnBorderEdge.
        /// </summary>
        public virtual bool HasNodeOnBorderPlane(MacroMesh mesh)
        {
            return false;
        }

        /// <summary>
        /// Base returns an empty box regardless of the mesh.
        /// </summary>
        public virtual BBox3 GetBBox(MacroMesh mesh)
        {
            return new BBox3();
        }
        #endregion
        #region -------------------------------------------- Virtual Properties ------------------------------------
        /// <summary>
        /// Base elements never report themselves as lying on the boundary.
        /// </summary>
        public virtual bool IsOnBoundary
        {
            get
            {
                return false;
            }
        }
        #endregion
        #region -------------------------------------------- Short Vectors Logic -----------------------------------
        /// <summary>
        /// Base version does nothing; subclasses override it and can delegate to the list overload
        /// or to RemoveShortEdgesBase.
        /// </summary>
        public virtual void RemoveShortEdges(int typ, MeshSuperElement meshEle)
        {
            // Do nothing
        }
        #endregion
        #endregion
        #region -------------------------------------------- Private Methods ---------------------------------------
        /// <summary>
        /// Builds meshEle.tmpFaces from the super element's solid only once, on first use, and
        /// shares it with RemoveShortEdgesBase. The code then visits every edge of every boundary
        /// face, including the closing edge from the last index to the first.
        /// </summary>
        public void RemoveShortEdges(int typ, MeshSuperElement meshEle, List<MacroSolidSurface> bounFaces)
        {
            var mesh = parent.ParentDetail.DataMacroMesh;
            if (meshEle.tmpFaces == null)
            {
                meshEle.tmpFaces = meshEle.SolidRef.FacesPolys();
            }

            foreach (MacroSolidSurface face in bounFaces)
            {
                for (int i = 0; i < face.indexList.Length; i++)
                {
                    int j = (i + 1) % face.indexList.Length;
                    MeshNode p1 = mesh.coords[face.indexList[i]];
                    MeshNode p2 = mesh.coords[face.indexList[j]];
                    if (typ == 2)
                    {
                        // The face's position in bounFaces selects the super-element polygon.
                        // IndexOf returns the first match, so a face listed twice always maps to
                        // the position of its first entry.
                        int polyIndex = GetBoundarySuperElementPolyIndex(bounFaces.IndexOf(face));
                        if (polyIndex >= 0)
                        {
                            // Any exception from an out-of-range polyIndex or from computing the
                            // polygon plane is swallowed, and that edge is skipped.
                            try
                            {
                                Plane polyPlane = meshEle.tmpFaces[polyIndex].GetPolygonPlane();
                                bool rc1 = InternRemoveShortEdge2(typ, mesh, meshEle, p1, p2, polyPlane);
                            }
                            catch
                            {
                                // Do nothing
                            }
                        }
                    }
                    else
                    {
                        bool rc1 = InternRemoveShortEdge2(typ, mesh, meshEle, p1, p2, null);
                    }
                }
            }
        }

        internal bool InternRemoveShortEdge2(int typ, MacroMesh mesh, MeshSuperElement meshEle, MeshNode p1, MeshNode p2, Plane polyPlane)
        {
            // Dummy
            return false;
        }

        /// <summary>
        /// Same edge walk as the list overload, but for every typ and without looking up a polygon
        /// plane. It shares the lazily built meshEle.tmpFaces cache.
        /// </summary>
        protected void RemoveShortEdgesBase(int typ, MacroSolidSurface[] faces, MeshSuperElement meshEle)
        {
            //Remove the shortest Edges

            var mesh = parent.ParentDetail.DataMacroMesh;
            if (meshEle.tmpFaces == null)
            {
                meshEle.tmpFaces = meshEle.SolidRef.FacesPolys();
            }

            foreach (MacroSolidSurface face in faces)
            {
                for (int i = 0; i < face.indexList.Length; i++)
                {
                    int j = (i + 1) % face.indexList.Length;
                    MeshNode p1 = mesh.coords[face.indexList[i]];
                    MeshNode p2 = mesh.coords[face.indexList[j]];
                    bool rc = InternRemoveShortEdge2(typ, mesh, meshEle, p1, p2, null);
                }
            }
        }

        /// <summary>
        /// Caches each face's plane in face.Tag the first time it is needed. Any non-Plane value
        /// already in Tag is replaced. The point must lie within 1e-7 of the plane before its
        /// contours are tested.
        /// </summary>
        public static Poly3 IsPointOnPolyEx(Vector3 pt, Poly3ExList faces)
        {
            foreach (Poly3Ex face in faces)
            {
                Plane plane = face.Tag as Plane;
                if (plane == null)
                {
                    plane = face.GetPolygonPlane();
                    face.Tag = plane;
                }
                if (Math.Abs(plane.GetDistance(pt)) < 0.0000001)
                {
                    foreach (Poly3 poly3 in face.Contours)
                    {
                        // The first contour containing the point decides the result for the whole
                        // search. If any contour from index 1 on also contains it, the method
                        // returns null without looking at later faces, so those contours act as
                        // cut-outs.
                        if (poly3.IsPointInside(pt))
                        {
                            //Anhand der Ansicht aus steht es inbetwenn
                            if (face.Contours.Count > 1)
                            {
                                for (int i = 1; i < face.Contours.Count; i++)
                                {
                                    if (face.Contours[i].IsPointInside(pt))
                                    {
                                        //Ok, da steht es drinnen...
                                        return null;
                                    }
                                }
                            }
                            // The returned polygon's Tag points back to its Poly3Ex, which in turn
                            // carries the plane in its Tag. ValidateBoundNormals reads that chain.
                            poly3.Tag = face; //Tag needed for faceindex
                            return poly3;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Identical search to the overload above, but the plane distance tolerance is dtol instead
        /// of 1e-7.
        /// </summary>
        public static Poly3 IsPointOnPolyEx(Vector3 pt, Poly3ExList faces, double dtol)
        {
            foreach (Poly3Ex face in faces)
            {
                Plane plane = face.Tag as Plane;
                if (plane == null)
                {
                    plane = face.GetPolygonPlane();
                    face.Tag = plane;
                }
                if (Math.Abs(plane.GetDistance(pt)) < dtol)
                {
                    foreach (Poly3 poly3 in face.Contours)
                    {
                        if (poly3.IsPointInside(pt))
                        {
                            //Anhand der Ansicht aus steht es inbetwenn
                            if (face.Contours.Count > 1)
                            {
                                for (int i = 1; i < face.Contours.Count; i++)
                                {
                                    if (face.Contours[i].IsPointInside(pt))
                                    {
                                        //Ok, da steht es drinnen...
                                        return null;
                                    }
                                }
                            }
                            poly3.Tag = face; //Tag needed for faceindex
                            return poly3;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Both endpoints must lie within dtol of the face plane. Only the edge midpoint is then
        /// tested against the contours. Example p1=(0,0,0), p2=(2,0,0) tests (1,0,0). The cut-out
        /// contours and the Tag chain follow the same rules as IsPointOnPolyEx.
        /// </summary>
        public static Poly3 IsEdgeOnPolyEx(Vector3 p1, Vector3 p2, Poly3ExList faces, double dtol)
        {
            foreach (Poly3Ex face in faces)
            {
                Plane plane = face.Tag as Plane;
                if (plane == null)
                {
                    plane = face.GetPolygonPlane();
                    face.Tag = plane;
                }
                double d1 = plane.GetDistance(p1);
                double d2 = plane.GetDistance(p2);
                if (Math.Abs(d1) < dtol && Math.Abs(d2) < dtol)
                {
                    // Test via MidPoint
                    Vector3 center = (p1 + p2) * 0.5;
                    foreach (Poly3 poly3 in face.Contours)
                    {
                        if (poly3.IsPointInside(center))
                        {
                            //Anhand der Ansicht aus steht es inbetwenn
                            if (face.Contours.Count > 1)
                            {
                                for (int i = 1; i < face.Contours.Count; i++)
                                {
                                    if (face.Contours[i].IsPointInside(center))
                                    {
                                        //Ok, da steht es drinnen...
                                        return null;
                                    }
                                }
                            }
                            poly3.Tag = face; //Tag needed for faceindex
                            return poly3;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// All three vertices must lie within dtol of the face plane, and only the triangle center
        /// from Vector3.CenterTriangle is tested against the contours. A center inside a cut-out
        /// contour returns null for the whole search.
        /// </summary>
        public static Poly3 IsTriangleOnPolyEx(Vector3 p1, Vector3 p2, Vector3 p3, Poly3ExList faces, double dtol)
        {
            foreach (Poly3Ex face in faces)
            {
                Plane plane = face.Tag as Plane;
                if (plane == null)
                {
                    plane = face.GetPolygonPlane();
                    face.Tag = plane;
                }
                double d1 = plane.GetDistance(p1);
                double d2 = plane.GetDistance(p2);
                double d3 = plane.GetDistance(p3);
                if (Math.Abs(d1) < dtol && Math.Abs(d2) < dtol && Math.Abs(d3) < dtol)
                {
                    // Test via MidPoint of triangle
                    Vector3 center = Vector3.CenterTriangle(p1, p2, p3);
                    foreach (Poly3 poly3 in face.Contours)
                    {
                        if (poly3.IsPointInside(center))
                        {
                            //Anhand der Ansicht aus steht es inbetwenn
                            if (face.Contours.Count > 1)
                            {
                                for (int i = 1; i < face.Contours.Count; i++)
                                {
                                    if (face.Contours[i].IsPointInside(center))
                                    {
                                        //Ok, da steht es drinnen...
                                        return null;
                                    }
                                }
                            }
                            poly3.Tag = face; //Tag needed for faceindex
                            return poly3;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Adds up GetElementSize for each face. The result is exactly that sum, so its meaning
        /// follows whatever GetElementSize reports per face.
        /// </summary>
        private static double CalculateVolumeOfMacroSolidSurfaces(MacroMesh mesh, MacroSolidSurface[] faces)
        {
            double vol = 0.0;
            foreach (MacroSolidSurface face in faces)
            {
                vol += face.GetElementSize(mesh);
            }
            return vol;
        }

        /// <summary>
        /// Sums the face centers and then divides by the number of faces.
        /// </summary>
        public static Vector3 CalcCenter(MacroMesh mesh, MacroSolidSurface[] faces)
        {
            // faces must be non-empty, since the sum is divided by faces.Length. Each face counts
            // once regardless of its size. Example: face centers (0,0,0) and (2,4,0) give (1,2,0).
            Vector3 center = new Vector3(0, 0, 0);
            double vol = CalculateVolumeOfMacroSolidSurfaces(mesh, faces);
            foreach (MacroSolidSurface face in faces)
            {
                center += face.GetCenter(mesh);
            }
            center /= faces.Length;
            return center;
        }

        /// <summary>
        /// Relies on a GetFaces override; with the base version it passes null to the summing loop.
        /// </summary>
        public virtual double CalcVolume(MacroMesh mesh)
        {
            return CalculateVolumeOfMacroSolidSurfaces(mesh, GetFaces());
        }
        #endregion
        #region -------------------------------------------- Visualization -----------------------------------------
        /// <summary>
        /// Builds a colored line from six coordinates and links it to the scene node in both
        /// directions. The line's ParentNode is set and the line is added to the node's Lines3D
        /// collection.
        /// </summary>
        protected static void CreateColoredLine(double x1, double y1, double z1,
           double x2, double y2, double z2,
           ISceneNode childVisuObject, Color4 color)
        {
            ColoredLine3 cw = new ColoredLine3();
            cw.Color = color;
            cw.Line.p1.x = x1;
            cw.Line.p1.y = y1;
            cw.Line.p1.z = z1;
            cw.Line.p2.x = x2;
            cw.Line.p2.y = y2;
            cw.Line.p2.z = z2;
            cw.ParentNode = childVisuObject;
            childVisuObject.Lines3D.Add(cw);
        }

        /// <summary>
        /// Vector overload of the helper above; the endpoint values go through CopyValuesFrom, and
        /// the line is attached to the node the same way.
        /// </summary>
        protected static void CreateColoredLine(Vector3 p1, Vector3 p2,
           ISceneNode childVisuObject, Color4 color)
        {
            ColoredLine3 cw = new ColoredLine3();
            cw.Color = color;
            cw.Line.p1.CopyValuesFrom(p1);
            cw.Line.p2.CopyValuesFrom(p2);
            cw.ParentNode = childVisuObject;
            int ind = childVisuObject.Lines3D.Add(cw);
        }

        /// <summary>
        /// Base element draws nothing; subclasses add their edges through CreateColoredLine.
        /// </summary>
        public virtual void GetColorLines(ISceneNode childVisuObject, Color4 color)
        {
            //dummy
        }

        /// <summary>
        /// Base element draws no boundary faces.
        /// </summary>
        public virtual void GetColorLinesOfBoundFaces(bool local, ISceneNode childVisuObject, Color4 color)
        {
        }

        /// <summary>
        /// Base returns null and leaves center unchanged; subclasses can build their solid through
        /// CreateVisualSolidBase.
        /// </summary>
        public virtual Solid GetVisuSolid(ref Vector3 center)
        {
            return null;
        }

        /// <summary>
        /// Fan-triangulates each face with at least three indices from its first vertex. The apex a
        /// stays at 0, b runs from 1 and c from 2. Example: a pentagon [10,11,12,13,14] gives
        /// triangles (10,11,12), (10,12,13) and (10,13,14). Faces with fewer than three indices
        /// contribute nothing.
        /// </summary>
        internal Solid CreateVisualSolidBase(MacroMesh mesh, MacroSolidSurface[] faces, ref Vector3 center)
        {
            try
            {
                Solid thesolid = new Solid();
                // The extreme start values let the first Min and Max comparisons take the real
                // coordinate.
                Vector3 minP = new Vector3(1e99, 1e99, 1e99);
                Vector3 maxP = new Vector3(-1e99, -1e99, -1e99);
                Poly3List polyList = new Poly3List();

                foreach (var face in faces)
                {
                    if (face.indexList.Length > 2)
                    {
                        int a = 0;
                        int b = 1;
                        for (int c = 2; c < face.indexList.Length; c++)
                        {
                            Poly3 poly = new Poly3();
                            minP.x = Math.Min(minP.x, mesh.coords[face.indexList[a]].coord.x);
                            minP.y = Math.Min(minP.y, mesh.coords[face.indexList[a]].coord.y);
                            minP.z = Math.Min(minP.z, mesh.coords[face.indexList[a]].coord.z);
                            maxP.x = Math.Max(maxP.x, mesh.coords[face.indexList[a]].coord.x);
                            maxP.y = Math.Max(maxP.y, mesh.coords[face.indexList[a]].coord.y);
                            maxP.z = Math.Max(maxP.z, mesh.coords[face.indexList[a]].coord.z);
                            // A triangle is kept only if all three sides are longer than 1e-5.
                            // Otherwise the triangle is skipped but b still advances, so the fan
                            // continues with the next pair.
                            if (mesh.coords[face.indexList[a]].coord.GetDistanceTo(mesh.coords[face.indexList[b]].coord) > 1e-5)
                            {
                                if (mesh.coords[face.indexList[b]].coord.GetDistanceTo(mesh.coords[face.indexList[c]].coord) > 1e-5)
                                {
                                    if (mesh.coords[face.indexList[c]].coord.GetDistanceTo(mesh.coords[face.indexList[a]].coord) > 1e-5)
                                    {
                                        // Sonst: Rendering-Fehler!

                                        int ind0 = poly.Points.Add(mesh.coords[face.indexList[a]].coord);
                                        int ind1 = poly.Points.Add(mesh.coords[face.indexList[b]].coord);
                                        int ind2 = poly.Points.Add(mesh.coords[face.indexList[c]].coord);
                                        polyList.Add(poly);
                                    }
                                }
                            }
                            b++;
                        }
                    }
                }
                // More than three triangles are needed, at least a tetrahedron's four, before
                // Construct is called. With fewer, an empty Solid is returned and center keeps its
                // incoming value.
                if (polyList.Count > 3)
                {
                    thesolid.Construct(polyList, 0);
                }
                else
                {
                    return new Solid();
                }
                // center is only assigned after Construct succeeds. Every failure path, including
                // an exception, returns an empty Solid with center unchanged.
                center = (minP + maxP) * 0.5;
                return thesolid;
            }
            catch
            {
                return new Solid();
            }
        }

        /// <summary>
        /// Ok commits a cutting step. Retry makes CreateMacroTetraedersOfLineList exclude the
        /// chosen node and try another. Invalid comes only from CutUpToTetraeder2Step1, and its
        /// callers turn it into Retry.
        /// </summary>
        enum TetraResult { Ok, Retry, Invalid };

        /// <summary>
        /// Removes node from every face that contains it, editing each such face's indexList by
        /// replacing it with a shorter array. Example: [4,7,9,2] without 9 becomes [4,7,2]. Callers
        /// pass a working copy of the faces, so changes made before an Invalid return are thrown
        /// away with that copy.
        /// </summary>
        private static TetraResult CutUpToTetraeder2Step1(List<MacroSolidSurface> faceList, int node, MacroMesh mesh, bool surfaceFlip)
        {
            List<MacroSolidSurface> olist = new List<MacroSolidSurface>();
            foreach (MacroSolidSurface face in faceList)
            {
                int pos = -1;
                // Only the first occurrence of the node is located and removed.
                for (int i = 0; i < face.indexList.Length; i++)
                {
                    if (face.indexList[i] == node)
                    {
                        pos = i;
                        break;
                    }
                }
                if (pos >= 0)
                {
                    // For a flipped quadrangle, the vertex opposite the removed node is checked
                    // with GetPlaneNodeDirection. Example: pos 1 checks index 3. A positive result
                    // with found set makes the whole step Invalid before any face is dropped.
                    if (surfaceFlip && face.GetIsSurfaceFlipped(mesh))
                    {
                        if (face.indexList.Length == 4)
                        {
                            // quadrangle Surface

                            Plane plane = face.GetPolygonPlane(mesh);
                            if (plane != null)
                            {
                                int k = (pos + 2) % face.indexList.Length;
                                bool found = false;
                                if (face.GetPlaneNodeDirection(mesh, plane, k, ref found))
                                {
                                    if (found)
                                    {
                                        return TetraResult.Invalid;
                                    }
                                }
                            }
                        }
                    }
                    // eliminate this node
                    if (face.indexList.Length - 1 < 3)
                    {
                        // degenerated surface
                        olist.Add(face);
                    }
                    else
                    {
                        int[] nidx = new int[face.indexList.Length - 1];
                        for (int i = 0; i < pos; i++)
                        {
                            nidx[i] = face.indexList[i];
                        }
                        for (int i = pos + 1; i < face.indexList.Length; i++)
                        {
                            nidx[i - 1] = face.indexList[i];
                        }
                        face.indexList = nidx;
                    }
                }
            }
            foreach (MacroSolidSurface s in olist)
            {
                bool rc = faceList.Remove(s);
            }
            return TetraResult.Ok;
        }

        /// <summary>
        /// Cutting always goes through CutUpBaseTetraeder_OLD_2, which first tries the peeling
        /// approach and then uses the ring-walk fallback.
        /// </summary>
        protected void CutUpBaseTetraeder(MeshSuperElement meshEle, MacroSolidSurface[] _faces, List<MacroBaseEle> cutUpList)
        {
            CutUpBaseTetraeder_OLD_2(meshEle, _faces, cutUpList);
        }
        #endregion
        #region -------------------------------------------- Tetraeder tools for connector -------------------------

        #region -------------------------------------------- CalcAdditionalLineList -------------
        /// <summary>
        /// Calculates all needed additional lines for cutting the base element in tetraeders.
        /// </summary>
        /// <param name="mesh"></param>
        /// <param name="vecface1">The surface with the needed Tetraeders.</param>
        /// <param name="surfaceFlip"></param>
        /// <returns></returns>
        private static MeshLineList CalcAdditionalLineList(MacroMesh mesh, List<MacroSolidSurface> vecface1, bool surfaceFlip)
        {
            // Erstellen einer Liste aller enthaltenen Linien
            MeshLineList lineList = new MeshLineList(mesh, surfaceFlip);
            // Registers every face's node ring; Finish follows once all surfaces are added and
            // before the list is handed to callers that read Lines, Neighbors and Groups.
            foreach (MacroSolidSurface mss in vecface1)
            {
                lineList.AddSurface(mss);
            }
            lineList.Finish();
            return lineList;
        }

        /// <summary>
        /// 
        /// Create still needed Tetraeders
        /// 
        /// </summary>
        /// <param name="lib"></param>
        /// <param name="prisma1"></param>
        /// <param name="vecface1"></param>
        /// <param name="prismaList"></param>
        /// <param name="lineList"></param>
        /// <param name="line"></param>
        /// <returns></returns>
        private static TetraResult CreateMacroTetraeders(MacroMesh lib, MeshSuperElement prisma1, List<MacroSolidSurface> vecface1, List<MacroBaseEle> prismaList, MeshLineList lineList, MeshLineList.MeshLine line)
        {

            // Used for a node with exactly four neighbors, and only when no three-neighbor
            // candidate is left. Node i becomes the apex and p1 to p4 are its neighbors in list
            // order.
            int i = line.NodeIndex;
            int p1Ind = lineList.Lines[line.Neighbors[0]].NodeIndex;
            int p2Ind = lineList.Lines[line.Neighbors[1]].NodeIndex;
            int p3Ind = lineList.Lines[line.Neighbors[2]].NodeIndex;
            int p4Ind = lineList.Lines[line.Neighbors[3]].NodeIndex;

            MacroTetraeder tetra1 = null;
            MacroTetraeder tetra2 = null;


            List<Line2> line2List = new List<Line2>();
            Matrix34 invMat = null;

            //--------------------------------------------------------------------------
            // Create a first Tetra
            //--------------------------------------------------------------------------

            Vector3 v1 = lib.coords[p2Ind].coord - lib.coords[p1Ind].coord;
            Vector3 v2 = lib.coords[p3Ind].coord - lib.coords[p1Ind].coord;
            Vector3 normal = Vector3.CrossProduct(v1, v2);
            // Orders the base so that the apex ends up at a negative distance from the plane built
            // from p1, p2, p3. Example: p1=(0,0,0), p2=(1,0,0), p3=(0,1,0) give normal (0,0,1). An
            // apex at (0,0,-1) keeps p1,p2,p3, while an apex at (0,0,1) uses p1,p3,p2.
            if (normal.Length > 0.0000000001)
            {
                normal.Normalize();
                Plane plane = new Plane(normal, lib.coords[p1Ind].coord);

                if (plane.GetDistance(lib.coords[i].coord) < -0.0000000001)
                {
                    //Correct surfaces
                    tetra1 = new MacroTetraeder(prisma1.SuperEleRef, p1Ind, p2Ind, p3Ind, i, false);
                }
                else
                {
                    tetra1 = new MacroTetraeder(prisma1.SuperEleRef, p1Ind, p3Ind, p2Ind, i, false);
                }

                prismaList.Add(tetra1);

                // Projects the first tetra's base triangle into the plane's 2D coordinates, so
                // that segments to the fourth neighbor can be tested against its three edges
                // below.
                invMat = plane.CreateInverseMatrix().GetMatrix34();
                Vector2 v21 = invMat.MultPointUV(lib.coords[tetra1.nodes[0]].coord);
                Vector2 v22 = invMat.MultPointUV(lib.coords[tetra1.nodes[1]].coord);
                Vector2 v23 = invMat.MultPointUV(lib.coords[tetra1.nodes[2]].coord);

                line2List.Add(new Line2(v21, v22));
                line2List.Add(new Line2(v22, v23));
                line2List.Add(new Line2(v23, v21));
            }
            // invMat stays null only when p1, p2, p3 are collinear (cross product length 1e-10 or
            // less). The base is then built from p1, p2, p4 instead. cp records the four neighbors
            // in a ring order that matches the chosen orientation.
            if (invMat == null)
            {
                //--------------------------------------------------------------------------
                // Fiese Ecke: Splitte das Rechteck in 2 Dreiecke
                //--------------------------------------------------------------------------
                int[] cp = null;
                // Cut Point Tetra
                v1 = lib.coords[p2Ind].coord - lib.coords[p1Ind].coord;
                v2 = lib.coords[p4Ind].coord - lib.coords[p1Ind].coord;
                normal = Vector3.CrossProduct(v1, v2);
                if (normal.Length > 0.0000000001)
                {
                    normal.Normalize();
                    Plane plane = new Plane(normal, lib.coords[p1Ind].coord);
                    if (plane.GetDistance(lib.coords[i].coord) < -0.0000000001)
                    {
                        //Correct surfaces
                        tetra1 = new MacroTetraeder(prisma1.SuperEleRef, p1Ind, p2Ind, p4Ind, i, false);
                        cp = new int[] { p1Ind, p2Ind, p3Ind, p4Ind };
                    }
                    else
                    {
                        tetra1 = new MacroTetraeder(prisma1.SuperEleRef, p1Ind, p4Ind, p2Ind, i, false);
                        cp = new int[] { p1Ind, p4Ind, p3Ind, p2Ind };
                    }
                    prismaList.Add(tetra1);
                }

                // After the apex is removed from every face, an Invalid result means this node
                // cannot be peeled, and the caller retries elsewhere. Fewer than three faces left
                // means the element is fully cut.
                TetraResult rc = CutUpToTetraeder2Step1(vecface1, i, lib, lineList.SurfaceFlip);
                if (rc == TetraResult.Invalid)
                {
                    return TetraResult.Retry;
                }
                if (vecface1.Count < 3)
                {
                    return TetraResult.Ok;
                }

                // The four-neighbor ring becomes a new face that closes the remaining polyhedron
                // where the apex was cut away.
                MacroSolidSurface dummyMSS = new MacroSolidSurface(cp);
                vecface1.Add(dummyMSS);

                // surfaceFlip
                if (MeshLineList.CalcAdditionalLineList(lib, vecface1, lineList.SurfaceFlip))
                {
                    return TetraResult.Retry;
                }
            }
            else
            {
                // p5Ind is the fourth neighbor, the same node as p4Ind, projected into the first
                // base plane.
                int p5Ind = lineList.Lines[line.Neighbors[3]].NodeIndex;
                Vector2 runPoint = invMat.MultPointUV(lib.coords[p5Ind].coord);
                int cutLine = -1;
                // For each of the first three neighbors, the segment from the fourth neighbor to
                // it is tested against the projected base edges. Only a proper crossing counts,
                // with both lambdas strictly between 0.0001 and 0.9999, so touching near an
                // endpoint does not count. The first crossing found sets cutLine.
                for (int j = 0; j < 3 && cutLine < 0; j++)
                {
                    int ind = lineList.Lines[line.Neighbors[j]].NodeIndex;
                    Vector2 p1 = runPoint;
                    Vector2 p2 = invMat.MultPointUV(lib.coords[ind].coord);
                    Line2 curLine = new Line2(p1, p2);

                    foreach (Line2 tmpLine in line2List)
                    {
                        IntersectionResult ir = curLine.Intersection(tmpLine);
                        if (ir.IsIntersecting)
                        {
                            if (ir.LambdaA > 0.0001 && ir.LambdaA < 0.9999 &&
                                ir.LambdaB > 0.0001 && ir.LambdaB < 0.9999)
                            {
                                cutLine = j;
                                break;
                            }
                        }
                    }
                }
                // Cut Point Tetra
                int p12 = -1;
                int p22 = -1;
                // p12 and p22 are the two of the first three neighbors other than cutLine, in
                // index order. Example: cutLine 1 gives neighbors 0 and 2. With no crossing
                // (cutLine -1) they are neighbors 0 and 1.
                for (int j = 0; j < 3; j++)
                {
                    if (j != cutLine)
                    {
                        if (p12 < 0)
                        {
                            p12 = lineList.Lines[line.Neighbors[j]].NodeIndex;
                        }
                        else if (p22 < 0)
                        {
                            p22 = lineList.Lines[line.Neighbors[j]].NodeIndex;
                        }
                    }
                }

                // The second tetra uses the fourth neighbor, p12, p22 and the apex, oriented by
                // the same negative-distance rule as the first.
                v1 = lib.coords[p12].coord - lib.coords[p5Ind].coord;
                v2 = lib.coords[p22].coord - lib.coords[p5Ind].coord;
                normal = Vector3.CrossProduct(v1, v2);
                if (normal.Length > 0.0000000001)
                {
                    normal.Normalize();
                    Plane plane = new Plane(normal, lib.coords[p5Ind].coord);
                    if (plane.GetDistance(lib.coords[i].coord) < -0.0000000001)
                    {
                        //Correct surfaces
                        tetra2 = new MacroTetraeder(prisma1.SuperEleRef, p5Ind, p12, p22, i, false);
                    }
                    else
                    {
                        tetra2 = new MacroTetraeder(prisma1.SuperEleRef, p5Ind, p22, p12, i, false);
                    }
                    prismaList.Add(tetra2);
                }
                TetraResult rc = CutUpToTetraeder2Step1(vecface1, i, lib, lineList.SurfaceFlip);
                if (rc == TetraResult.Invalid)
                {
                    return TetraResult.Retry;
                }
                if (vecface1.Count < 3)
                {
                    return TetraResult.Ok;
                }
                // Both new closing faces list the tetrahedra's first three nodes in reverse order.
                // They are added only if the second tetra was built, so they can replace the faces
                // removed with the apex.
                if (normal.Length > 0.0000000001)
                {
                    MacroSolidSurface mss1 = new MacroSolidSurface(new int[] { tetra1.nodes[2], tetra1.nodes[1], tetra1.nodes[0] });
                    MacroSolidSurface mss2 = new MacroSolidSurface(new int[] { tetra2.nodes[2], tetra2.nodes[1], tetra2.nodes[0] });
                    vecface1.Add(mss1);
                    vecface1.Add(mss2);
                }
            }
            if (MeshLineList.CalcAdditionalLineList(lib, vecface1, lineList.SurfaceFlip))
            {
                return TetraResult.Retry;
            }
            return TetraResult.Ok;
        }


        /// <summary>
        /// Create final (not splittable) Tetraeders
        /// </summary>
        /// <param name="mesh"></param>
        /// <param name="prisma1"></param>
        /// <param name="vecface1"></param>
        /// <param name="prismaList"></param>
        /// <param name="lineList"></param>
        /// <param name="line"></param>
        /// <returns></returns>
        private static TetraResult CreateTetraeders(MacroMesh mesh, MeshSuperElement prisma1, List<MacroSolidSurface> vecface1, List<MacroBaseEle> prismaList, MeshLineList lineList, MeshLineList.MeshLine line)
        {
            // Used for a node with exactly three neighbors: the node p4 is the apex and its
            // neighbors form the base.
            int p1 = lineList.Lines[line.Neighbors[0]].NodeIndex;
            int p2 = lineList.Lines[line.Neighbors[1]].NodeIndex;
            int p3 = lineList.Lines[line.Neighbors[2]].NodeIndex;
            int p4 = line.NodeIndex;

            Plane planeTmp = new Plane(
                mesh.coords[p1].coord,
                mesh.coords[p2].coord,
                mesh.coords[p3].coord);

            // If the apex lies more than 1e-10 on the positive side of the plane through p1, p2,
            // p3, then p2 and p3 are swapped. An apex within that tolerance keeps the original
            // order.
            if (planeTmp.GetDistance(mesh.coords[p4].coord) > 0.0000000001)
            {
                p1 = lineList.Lines[line.Neighbors[0]].NodeIndex;
                p2 = lineList.Lines[line.Neighbors[2]].NodeIndex;
                p3 = lineList.Lines[line.Neighbors[1]].NodeIndex;
            }

            MacroTetraeder tetra = new MacroTetraeder(prisma1.SuperEleRef, p1, p2, p3, p4, false);
            prismaList.Add(tetra);

            TetraResult rc = CutUpToTetraeder2Step1(vecface1, p4, mesh, lineList.SurfaceFlip);
            if (rc == TetraResult.Invalid)
            {
                return TetraResult.Retry;
            }
            if (vecface1.Count < 3)
            {
                return TetraResult.Ok;
            }

            // The base reversed closes the rest of the polyhedron. Example: neighbors a, b, c with
            // apex d give tetra (a,b,c,d) and the new face [c,b,a].
            MacroSolidSurface mss1 = new MacroSolidSurface(new int[] { tetra.nodes[2], tetra.nodes[1], tetra.nodes[0] });
            vecface1.Add(mss1);

            if (MeshLineList.CalcAdditionalLineList(mesh, vecface1, lineList.SurfaceFlip))
            {
                return TetraResult.Retry;
            }
            return TetraResult.Ok;
        }

        #endregion


        private static double CalcActualFaceArea(MacroMesh lib, MacroSolidSurface face)
        {
            double sum = 0.0;
            int len = face.indexList.Length;
            Vector3 A1 = lib.coords[face.indexList[0]].coord;
            for (int i = 1; i < len; i++)
            {
                Vector3 A2 = lib.coords[face.indexList[i]].coord - A1;
                Vector3 A3 = lib.coords[face.indexList[(i + 1) % len]].coord - lib.coords[face.indexList[i]].coord;
                Vector3 m = Vector3.CrossProduct(A2, A3);
                sum += Vector3.ScalarTripleProduct(A2, A3, m);
            }
            return sum / 2.0;
        }

        /// <summary>
        /// Sorting the faces according its area.
        /// </summary>
        /// <param name="mesh"></param>
        /// <param name="faces"></param>
        public static void SortFacesArea(MacroMesh mesh, List<MacroSolidSurface> faces)
        {
            // Each face's area is computed once as the absolute Poly3.Area of its points. The
            // faces are then Shell-sorted with gaps cnt/2, cnt/4, ... 1 into descending area
            // order. faceArea is swapped in step with faces so index k always pairs a face with
            // its own area. Example cnt=5 uses gaps 2 then 1. Lists with zero or one face skip the
            // loop, and equal areas may change order.
            int cnt = faces.Count;
            double[] faceArea = new double[cnt];
            for (int j = 0; j < cnt; j++)
            {
                Poly3 poly = new Poly3();
                for (int pi = faces[j].indexList.Length, i = 0; i < pi; i++)
                {
                    int ni = faces[j].indexList[i];
                    int ind = poly.Points.Add(mesh.coords[ni].coord);
                }
                faceArea[j] = Math.Abs(poly.Area);
            }
            for (int gap = cnt / 2; gap > 0; gap /= 2)
            {
                for (int i = gap; i < cnt; i++)
                {
                    for (int j = i - gap; j >= 0 && faceArea[j] < faceArea[j + gap]; j -= gap)
                    {
                        int j1 = j + gap;
                        var h = faces[j];
                        faces[j] = faces[j1];
                        faces[j1] = h;
                        var d = faceArea[j];
                        faceArea[j] = faceArea[j1];
                        faceArea[j1] = d;
                    }
                }
            }
        }

        protected bool CutUpBaseTetraeder3(MeshSuperElement meshEle, MacroSolidSurface[] faces, List<MacroBaseEle> cutUpList)
        {
            // The cutter is disposed by the using block. Its tetrahedra are appended only when
            // Execute reports success, and the method returns true either way.
            MacroTetraCutter cons = new MacroTetraCutter(parent.ParentDetail.DataMacroMesh, this, faces);
            using (cons)
            {
                if (cons.Execute())
                {
                    cutUpList.AddRange(cons.Result);
                }
            }
            return true;
        }

        /// <summary>
        /// Repeatedly peels tetrahedra off a working copy of faces, for at most 100 rounds. It
        /// succeeds once fewer than three faces remain. On failure, faceListRest holds the faces
        /// that the caller's fallback still has to split.
        /// </summary>
        protected bool CutUpBaseTetraeder2(MeshSuperElement meshEle, MacroSolidSurface[] faces, ref List<MacroSolidSurface> faceListRest, List<MacroBaseEle> cutUpList)
        {
            MacroMesh mesh = parent.ParentDetail.DataMacroMesh;

            // Works on a separate list so removing and adding faces never changes the caller's
            // array.
            List<MacroSolidSurface> fc = new List<MacroSolidSurface>();
            foreach (MacroSolidSurface mss in faces)
            {
                fc.Add(mss);
            }
            List<MacroBaseEle> mbel = new List<MacroBaseEle>();
            // Each round peels at least one step. If a step succeeds and fewer than three faces
            // remain, all collected tetrahedra are committed. If a step fails, the tetrahedra
            // collected so far are committed and the leftover faces are handed back. After 100
            // rounds, nothing from mbel is committed and the caller receives the original faces.
            for (int ii = 0; ii < 100; ii++)
            {


                if (CreateBaseMacroTetraeders(mesh, meshEle, ref fc, mbel))
                {
                    if (fc.Count < 3)
                    {
                        cutUpList.AddRange(mbel);
                        return true;
                    }
                }
                else
                {
                    cutUpList.AddRange(mbel);
                    faceListRest = fc;
                    return false;
                }
            }
            faceListRest = new List<MacroSolidSurface>(faces);
            return false;
        }


        /// <summary>
        /// 
        /// CreateBaseTetraeder
        /// 
        /// </summary>
        /// <param name="mesh">The MacroMesh Storage with the Coordinates</param>
        /// <param name="prisma1">The packed prism storage</param>
        /// <param name="vecface1"></param>
        /// <param name="prismaList"></param>
        /// <returns></returns>
        private bool CreateBaseMacroTetraeders(MacroMesh mesh, MeshSuperElement prisma1, ref List<MacroSolidSurface> vecface1, List<MacroBaseEle> prismaList)
        {
            // surfaceFlip
            MeshLineList lineList = CalcAdditionalLineList(mesh, vecface1, true);
            List<MeshLineList> parts = lineList.SplitIntoParts();
            // When the faces split into several parts, each part is cut separately. Its faces are
            // taken out of vecface1 and put back only when cutting succeeds and more than three
            // faces remain. This branch returns true even if no part produced a tetra.
            if (parts != null && parts.Count > 0)
            {
                foreach (MeshLineList part in parts)
                {
                    List<MacroSolidSurface> partFaces = new List<MacroSolidSurface>();
                    foreach (MeshLineList.LineGroup group in part.Groups)
                    {
                        partFaces.Add(group.Surface);
                    }
                    foreach (MacroSolidSurface face in partFaces)
                    {
                        bool removed = vecface1.Remove(face);
                    }
                    if (CreateMacroTetraedersOfLineList(mesh, prisma1, part, ref partFaces, prismaList))
                    {
                        if (partFaces.Count > 3)
                        {
                            foreach (MacroSolidSurface face in partFaces)
                            {
                                vecface1.Add(face);
                            }
                        }
                    }
                }
                return true;
            }
            // A single connected part is cut in one step on the whole face list, and that result
            // is returned.
            return CreateMacroTetraedersOfLineList(mesh, prisma1, lineList, ref vecface1, prismaList);
        }

        private bool CreateMacroTetraedersOfLineList(MacroMesh mesh, MeshSuperElement prisma1, MeshLineList lineList, ref List<MacroSolidSurface> vecface1, List<MacroBaseEle> prismaList)
        {
            TetraResult createMacroTetraeder = TetraResult.Ok;
            List<int> loopRestartLine = new List<int>();
            // Each attempt starts from a fresh deep copy of the faces and an empty tetra list. A
            // Retry therefore discards every face edit and tetra from that attempt, and only an Ok
            // result commits them.
            while (true)
            {
                List<MacroSolidSurface> newVecface1 = MacroSolidSurface.DeepCopy(vecface1);
                List<MacroBaseEle> prismaList1 = new List<MacroBaseEle>();

                MeshLineList.MeshLine usedLine = null;
                // First choice, only with SurfaceFlip: the first unmarked three-neighbor node that
                // has at least one marked neighbor and has not been tried yet.
                if (lineList.SurfaceFlip)
                {
                    foreach (MeshLineList.MeshLine line in lineList.Lines)
                    {
                        if (line.Neighbors.Count == 3)
                        {
                            if (!loopRestartLine.Contains(line.NodeIndex))
                            {
                                if (!line.IsMarked)
                                {
                                    int t = 0;
                                    foreach (int i in line.Neighbors)
                                    {
                                        if (lineList.Lines[i].IsMarked)
                                        {
                                            t++;
                                        }
                                    }
                                    if (t > 0)
                                    {
                                        usedLine = line;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
                // Second choice: the first untried, unmarked node with three neighbors, regardless
                // of its neighbors' marks.
                if (usedLine == null)
                {
                    foreach (MeshLineList.MeshLine line in lineList.Lines)
                    {
                        if (line.Neighbors.Count == 3)
                        {
                            if (!loopRestartLine.Contains(line.NodeIndex))
                            {
                                if (!line.IsMarked)
                                {
                                    usedLine = line;
                                    break;
                                }
                            }
                        }
                    }
                }
                if (usedLine == null)
                {
                    // Third and fourth choices repeat the same two rules for nodes with four
                    // neighbors. Those go to CreateMacroTetraeders, while three-neighbor nodes go
                    // to CreateTetraeders.
                    if (lineList.SurfaceFlip)
                    {
                        foreach (MeshLineList.MeshLine line in lineList.Lines)
                        {
                            if (line.Neighbors.Count == 4)
                            {
                                if (!loopRestartLine.Contains(line.NodeIndex))
                                {
                                    if (!line.IsMarked)
                                    {
                                        int t = 0;
                                        foreach (int i in line.Neighbors)
                                        {
                                            if (lineList.Lines[i].IsMarked)
                                            {
                                                t++;
                                            }
                                        }
                                        if (t > 0)
                                        {
                                            usedLine = line;
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    if (usedLine == null)
                    {
                        foreach (MeshLineList.MeshLine line in lineList.Lines)
                        {
                            if (line.Neighbors.Count == 4)
                            {
                                if (!loopRestartLine.Contains(line.NodeIndex))
                                {
                                    if (!line.IsMarked)
                                    {
                                        usedLine = line;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                    // When no untried candidate of either kind is left, the part cannot be peeled
                    // further and false is returned.
                    if (usedLine == null)
                    {
                        return false;
                    }
                    createMacroTetraeder = CreateMacroTetraeders(mesh, prisma1, newVecface1, prismaList1, lineList, usedLine);
                }
                else
                {
                    createMacroTetraeder = CreateTetraeders(mesh, prisma1, newVecface1, prismaList1, lineList, usedLine);
                }
                if (createMacroTetraeder == TetraResult.Ok)
                {
                    // hurra
                    vecface1 = newVecface1;
                    prismaList.AddRange(prismaList1);
                    return true;
                }
                else if (createMacroTetraeder == TetraResult.Retry)
                {
                    // Zu viel Schachtelei haengt sich manchmal unendlich rein, deswegen nur merken
                    // und das naechste mal ausschliessen.
                    if (usedLine != null)
                    {
                        // The node is excluded from later attempts, so each node is tried at most
                        // once. The loop therefore ends after at most one attempt per node in the
                        // line list.
                        loopRestartLine.Add(usedLine.NodeIndex);
                    }
                }
                else
                {
                    break; // sollte nicht vorkommen
                }
            }
            return false;
        }


        private static void CreateFinalMacroTetraeders(MeshSuperElement mole, List<MacroSolidSurface> faceList, List<MacroBaseEle> prismaList)
        {
            MacroSolid msol = new MacroSolid(mole.SuperEleRef);
            msol.BeginFaces();
            int i = 0;
            foreach (MacroSolidSurface face in faceList)
            {
                int[] nidx = new int[face.indexList.Length];
                for (int j = 0; j < face.indexList.Length; j++)
                {
                    nidx[j] = face.indexList[j];
                }
                msol.AddFace(nidx);
                i++;
            }
            msol.EndFaces();
            prismaList.Add(msol);
        }

        public virtual void CutUpToTetraeder(MeshSuperElement meshEle, List<MacroBaseEle> cutUpList)
        {
            //Dummy
        }
        #endregion
        #region -------------------------------------------- FEM v2.0 ----------------------------------------------
        public virtual void CutUpToFEM(MeshSuperElement meshEle, List<MacroBaseEle> cutUpList, ref int cntTetraeder, ref int cntPrism8)
        {
            //Dummy
        }
        #endregion
        #region -------------------------------------------- Plane Match -------------------------------------------
        /// <summary>
        /// True as soon as any node lies more than 1e-3 on the negative side of the plane; no nodes
        /// gives false.
        /// </summary>
        bool HasNodeOnXXXPlane(MacroMesh mesh, Plane plane)
        {
            foreach (int i in this.nodes)
            {
                double dist = plane.GetDistance(mesh.coords[i].coord);
                if (dist < -1e-3)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// True as soon as any node lies more than 1e-3 on the positive side; no nodes gives false.
        /// </summary>
        bool HasNodeOnYYYPlane(MacroMesh mesh, Plane plane)
        {
            foreach (int i in this.nodes)
            {
                double dist = plane.GetDistance(mesh.coords[i].coord);
                if (dist > 1e-3)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// True only when every node's distance is at least consts; no nodes gives true.
        /// </summary>
        bool HasNoNodeOnYYYPlane(MacroMesh mesh, Plane plane, double consts)
        {
            foreach (int i in this.nodes)
            {
                double dist = plane.GetDistance(mesh.coords[i].coord);
                if (dist < consts)
                {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// True only when every node's distance is at most consts; no nodes gives true.
        /// </summary>
        bool HasNoOnXXXPlane(MacroMesh mesh, Plane plane, double consts)
        {
            foreach (int i in this.nodes)
            {
                double dist = plane.GetDistance(mesh.coords[i].coord);
                if (dist > consts)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Bad Checker for coplanar Macros
        /// </summary>
        /// <param name="mesh"></param>
        /// <param name="plane"></param>
        /// <returns></returns>
        internal bool HasNodeOnPlane(MacroMesh mesh, Plane plane)
        {
            // Nodes beyond 1e-3 on both sides mean the plane cuts the element. Otherwise the
            // element is not cut when all distances are at least 0.0001, or all at most 0.0001,
            // which includes an element lying in the plane. Example: distances {0, 0.0005} fail
            // both all-sided tests and return true, as do {-0.0005, 0.5}.
            if (HasNodeOnXXXPlane(mesh, plane))
            {
                if (HasNodeOnYYYPlane(mesh, plane))
                {
                    return true;
                }
            }
            if (HasNoNodeOnYYYPlane(mesh, plane, 0.0001))
            {
                return false;
            }
            if (HasNoOnXXXPlane(mesh, plane, 0.0001))
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Base element produces no clipped faces; callers must handle null.
        /// </summary>
        internal virtual List<MacroSolidClippedSurface> GetSplitFaceFromPlane(MacroMesh mesh, Plane plane)
        {
            return null;
        }
        #endregion
        #region -------------------------------------------- OLD_1 -------------------------------------------------

        protected void CutUpBaseTetraeder_OLD_2(MeshSuperElement meshEle, MacroSolidSurface[] _faces, List<MacroBaseEle> cutUpList)
        {
            List<MacroSolidSurface> faceListRest = null;
            // The peeling approach is tried first, and on success its tetrahedra are already in
            // cutUpList. On failure, faceListRest holds the faces still to be split by the ring
            // walk below.
            bool itworks = CutUpBaseTetraeder2(meshEle, _faces, ref faceListRest, cutUpList);
            if (itworks)
            {
                return;
            }
            var mesh = parent.ParentDetail.DataMacroMesh;

            // The fallback list is built without surface flipping, and lines are combined before
            // Finish.
            MeshLineList lineList = new MeshLineList(mesh, false);
            foreach (MacroSolidSurface mss in faceListRest)
            {
                lineList.AddSurface(mss);
            }
            lineList.CombineMultiplyLines();
            lineList.Finish();

            // diese Liste wird am Ende an die cutUpList angehaengt
            List<MacroBaseEle> nmbel = new List<MacroBaseEle>();
            // Slots 1 to 3 hold the current base triangle and slot 4 the apex found for it; slot 0
            // is not used.
            MeshLineList.MeshLine[] tetraFaceNode = new MeshLineList.MeshLine[5];

            // first tetra with only 1 side as given face.
            foreach (MeshLineList.LineGroup group in lineList.Groups)
            {
                int ii = 0;
                int j = 1;
                int k = 2;
                // The first triangle of the group's node ring fixes plane p, which every check for
                // this group then uses. The modulo on k lets a two-entry group wrap to its first
                // line.
                tetraFaceNode[1] = lineList.Lines[group.LineIndices[ii]];
                tetraFaceNode[2] = lineList.Lines[group.LineIndices[j]];
                tetraFaceNode[3] = lineList.Lines[group.LineIndices[k % group.LineIndices.Length]];
                tetraFaceNode[4] = null;


                List<MacroBaseEle> lnmbel = new List<MacroBaseEle>();
                var p = new Plane(
                    mesh.coords[tetraFaceNode[1].NodeIndex].coord,
                    mesh.coords[tetraFaceNode[2].NodeIndex].coord,
                    mesh.coords[tetraFaceNode[3].NodeIndex].coord);

                // Faces of earlier tetrahedra that lie in plane p, compared by all four plane
                // coefficients within 1e-5, mark the parts of this face that are already covered.
                List<MacroSolidSurface> prismfaceList = CalcAdditionalLineList(p, mesh, nmbel);

                // connect to a free coordinate
                for (int j1 = group.LineIndices.Length; k < j1; k++)
                {
                    // Each iteration forms triangle (ii, j, k) over the group's ring. The branches
                    // below may move ii, j, k and reassign the bound j1 to continue the walk from
                    // another ring position.
                    tetraFaceNode[4] = null;
                    tetraFaceNode[1] = lineList.Lines[group.LineIndices[ii]];
                    tetraFaceNode[2] = lineList.Lines[group.LineIndices[j % group.LineIndices.Length]];
                    tetraFaceNode[3] = lineList.Lines[group.LineIndices[k % group.LineIndices.Length]];

                    // When the first two nodes already lie on a covered face and the closing edge
                    // is used or the triangle matches a covered face, the walk shifts by one.
                    // Example ii=0, j=1: ii becomes 1, j becomes 2 after j++, and k becomes 3
                    // after the loop increment, with the bound one past the ring length.
                    if (CheckTetraFaceArtikel(prismfaceList, mesh, tetraFaceNode[1]))
                    {
                        if (CheckTetraFaceArtikel(prismfaceList, mesh, tetraFaceNode[2]))
                        {
                            if (CheckLineOnOtherTetra(p, tetraFaceNode[3].NodeIndex, tetraFaceNode[1].NodeIndex, mesh, nmbel) ||
                                !CheckTetraFaceArtikel(prismfaceList, mesh, tetraFaceNode)) // 3 Zeile, schraeg im artikel
                            {
                                ii = j;
                                j = ii;
                                k = j + 1;
                                j1 = group.LineIndices.Length + 1;
                                j++;
                                continue;
                            }
                        }
                    }
                    // If any triangle edge is already an edge of an earlier tetra in this plane,
                    // the walk jumps to the next position jj whose following node is not on a
                    // covered face. ii and j move to jj, and after the increments the triangle
                    // restarts there with bound ii+3.
                    if (CheckLineOnOtherTetra(p, tetraFaceNode[1].NodeIndex, tetraFaceNode[2].NodeIndex, mesh, nmbel) ||
                        CheckLineOnOtherTetra(p, tetraFaceNode[2].NodeIndex, tetraFaceNode[3].NodeIndex, mesh, nmbel) ||
                        CheckLineOnOtherTetra(p, tetraFaceNode[3].NodeIndex, tetraFaceNode[1].NodeIndex, mesh, nmbel)) // ein Seite koennen doch mehreres haben...)
                    {
                        // Dreieck schraeg im Artikel
                        for (int jj = ii + 1; jj < group.LineIndices.Length; jj++)
                        {
                            if (CheckTetraFaceArtikel(prismfaceList, mesh, lineList.Lines[group.LineIndices[(jj + 1) % group.LineIndices.Length]]))
                            {
                                // immer noch kein verwertetes Dreieck
                            }
                            else
                            {
                                ii = jj;
                                j = jj;
                                k = jj + 1;
                                j1 = ii + 3;
                                break;
                            }
                        }

                    }
                    else if (!CheckTetraFaceArtikel(prismfaceList, mesh, tetraFaceNode))
                    {
                        // tetra is in depth
                        // looking for an other point
                        for (int jj = ii + 1; jj < group.LineIndices.Length; jj++)
                        {
                            if (CheckTetraFaceArtikel(prismfaceList, mesh, lineList.Lines[group.LineIndices[(jj + 1) % group.LineIndices.Length]]))
                            {
                                // immer noch kein verwertetes Dreieck
                            }
                            else
                            {
                                ii = jj;
                                j = jj;
                                k = jj + 1;
                                j1 = ii + 3;
                                break;
                            }
                        }
                    }
                    else
                    {
                        // da besteht Chance auf einen Circel... Faustregel, wenn nebeneinander gehen mehr als das eigene Dreieck angezogen wird, gibts einen neuen Circel
                        // zweiter fall, circel Pfeif auf die Regel, weil die das erst gar nicht abdeckt.
                        CutUpCircelTetraeder(p, lineList, tetraFaceNode, mesh, nmbel);


                        if (tetraFaceNode[4] != null)
                        {
                            MacroTetraeder tmp = new MacroTetraeder(meshEle.SuperEleRef,
                               tetraFaceNode[1].NodeIndex,
                               tetraFaceNode[2].NodeIndex,
                               tetraFaceNode[3].NodeIndex,
                               tetraFaceNode[4].NodeIndex,
                               true);
                            lnmbel.Add(tmp);
                        }
                    }
                    j++;
                }
                nmbel.AddRange(lnmbel);
            }
            cutUpList.AddRange(nmbel);
        }

        private static void FindTetraTopNode(MeshLineList lineList, MeshLineList.MeshLine[] tetraFaceNode, MacroMesh mesh, List<MacroBaseEle> nmbel)
        {
            if (tetraFaceNode[4] == null)
            {
                Plane p = new Plane(
                    mesh.coords[tetraFaceNode[1].NodeIndex].coord,
                    mesh.coords[tetraFaceNode[2].NodeIndex].coord,
                    mesh.coords[tetraFaceNode[3].NodeIndex].coord);

                for (int i = 1; i <= 3; i++)
                {
                    foreach (int i1 in tetraFaceNode[i].Neighbors)
                    {
                        int i2 = lineList.Lines[i1].NodeIndex;
                        if (Math.Abs(p.GetDistance(mesh.coords[i2].coord)) > 0.00001 &&
                            !CheckLineOnOtherTetra(tetraFaceNode[1].NodeIndex, i2, mesh, nmbel) &&
                            !CheckLineOnOtherTetra(tetraFaceNode[2].NodeIndex, i2, mesh, nmbel) &&
                            !CheckLineOnOtherTetra(tetraFaceNode[3].NodeIndex, i2, mesh, nmbel))
                        {
                            tetraFaceNode[4] = lineList.Lines[i1];
                            return;
                        }
                    }
                }
            }
        }

        private void CutUpCircelTetraeder(Plane polyPlane, MeshLineList lineList, MeshLineList.MeshLine[] tetraFaceNode, MacroMesh mesh, List<MacroBaseEle> nmbel)
        {
            // First pass: neighbors of the three base nodes, skipping the base lines themselves.
            // Second pass: every line in the list. A candidate is rejected if it lies within 1e-5
            // of the plane, if an edge from any base node to it is already used (CheckLineToLine),
            // or if CheckLineToCircel reports a base edge with it. The first candidate not
            // rejected fills slot 4.
            if (tetraFaceNode[4] == null)
            {
                // test tetraFaceNode[1-3] with all other points to the boarders of plane
                for (int i = 1; i <= 3; i++)
                {
                    foreach (int i1 in tetraFaceNode[i].Neighbors)
                    {
                        if (i1 == tetraFaceNode[1].Index ||
                            i1 == tetraFaceNode[2].Index ||
                            i1 == tetraFaceNode[3].Index)
                        {
                            continue;
                        }
                        int i2 = lineList.Lines[i1].NodeIndex;
                        if (Math.Abs(polyPlane.GetDistance(mesh.coords[i2].coord))
                            <= 0.00001)
                        {
                            // flat to, first is must be done
                        }
                        else if (
                            CheckLineOnOtherTetra(tetraFaceNode[1].NodeIndex, i2, mesh, nmbel) ||
                            CheckLineOnOtherTetra(tetraFaceNode[2].NodeIndex, i2, mesh, nmbel) ||
                            CheckLineOnOtherTetra(tetraFaceNode[3].NodeIndex, i2, mesh, nmbel))
                        {
                            // allready blocked
                        }
                        else if (
                            CheckLineOnOtherTetra(tetraFaceNode[1], tetraFaceNode[2], lineList.Lines[i1], mesh, nmbel) ||
                            CheckLineOnOtherTetra(tetraFaceNode[2], tetraFaceNode[3], lineList.Lines[i1], mesh, nmbel) ||
                            CheckLineOnOtherTetra(tetraFaceNode[3], tetraFaceNode[1], lineList.Lines[i1], mesh, nmbel))
                        {
                            // allready blocked
                        }
                        else
                        {
                            tetraFaceNode[4] = lineList.Lines[i1];
                            return;
                        }
                    }
                }
                // test all other fartherOff nodes
                foreach (MeshLineList.MeshLine i in lineList.Lines)
                {
                    if (tetraFaceNode[1].NodeIndex == i.NodeIndex ||
                        tetraFaceNode[2].NodeIndex == i.NodeIndex ||
                        tetraFaceNode[3].NodeIndex == i.NodeIndex)
                    {
                        continue;
                    }
                    int i2 = i.NodeIndex;
                    if (Math.Abs(polyPlane.GetDistance(mesh.coords[i2].coord))
                        <= 0.00001)
                    {
                        // flat to, first is must be done
                    }
                    else if (
                        CheckLineOnOtherTetra(tetraFaceNode[1].NodeIndex, i2, mesh, nmbel) ||
                        CheckLineOnOtherTetra(tetraFaceNode[2].NodeIndex, i2, mesh, nmbel) ||
                        CheckLineOnOtherTetra(tetraFaceNode[3].NodeIndex, i2, mesh, nmbel))
                    {
                        // allready blocked
                    }
                    else if (
                        CheckLineOnOtherTetra(tetraFaceNode[1], tetraFaceNode[2], i, mesh, nmbel) ||
                        CheckLineOnOtherTetra(tetraFaceNode[2], tetraFaceNode[3], i, mesh, nmbel) ||
                        CheckLineOnOtherTetra(tetraFaceNode[3], tetraFaceNode[1], i, mesh, nmbel))
                    {
                        // allready blocked
                    }
                    else
                    {

                        tetraFaceNode[4] = i;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Every element of tetraList must be a MacroTetraeder, because the foreach casts each one
        /// and throws otherwise. The ring walk only ever adds MacroTetraeder objects to the list it
        /// passes here.
        /// </summary>
        private static bool CheckLineOnOtherTetra(int p1, int p2, MacroMesh mesh, List<MacroBaseEle> tetraList)
        {
            foreach (MacroTetraeder tetra in tetraList)
            {
                if (tetra.CheckLineToLine(p1, p2, mesh))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Same cast requirement as the overload above; the plane is passed on to CheckLineToLine.
        /// </summary>
        private static bool CheckLineOnOtherTetra(Plane polyPlane, int p1, int p2, MacroMesh mesh, List<MacroBaseEle> tetraList)
        {
            foreach (MacroTetraeder tetra in tetraList)
            {
                if (tetra.CheckLineToLine(polyPlane, p1, p2, mesh))
                {
                    return true;
                }
            }
            return false;
        }

        private List<MacroSolidSurface> CalcAdditionalLineList(Plane polyPlane, MacroMesh mesh, List<MacroBaseEle> tetraList)
        {
            // Only faces whose A, B, C and D each match the given plane within 1e-5 are collected.
            // A coplanar face with the opposite normal has negated coefficients and is therefore
            // not included.
            List<MacroSolidSurface> v = new List<MacroSolidSurface>();
            foreach (MacroTetraeder tetra in tetraList)
            {
                // Nur wenn eine Flaeche in der Plane liegt von einer vorhandenen Tetraeder
                foreach (MacroSolidSurface mss in tetra.GetFaces())
                {
                    Plane p = mss.GetPlane(mesh);
                    if (Math.Abs(p.A - polyPlane.A) > 0.00001)
                    {
                        continue;
                    }
                    if (Math.Abs(p.B - polyPlane.B) > 0.00001)
                    {
                        continue;
                    }
                    if (Math.Abs(p.C - polyPlane.C) > 0.00001)
                    {
                        continue;
                    }
                    if (Math.Abs(p.D - polyPlane.D) > 0.00001)
                    {
                        continue;
                    }
                    v.Add(mss);
                }
            }
            return v;
        }

        /// <summary>
        /// Absolute 1e-5 tolerance on all four coefficients. A plane with its normal reversed
        /// differs in sign and compares as unequal.
        /// </summary>
        internal static bool ComparePlaneAABC(Plane p1, Plane p2)
        {
            if (Math.Abs(p2.A - p1.A) > 0.00001)
            {
                return false;
            }
            if (Math.Abs(p2.B - p1.B) > 0.00001)
            {
                return false;
            }
            if (Math.Abs(p2.C - p1.C) > 0.00001)
            {
                return false;
            }
            if (Math.Abs(p2.D - p1.D) > 0.00001)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns false as soon as a single face contains all three base nodes, meaning the
        /// triangle lies within an existing face. Otherwise it returns true, including for an empty
        /// face list.
        /// </summary>
        private bool CheckTetraFaceArtikel(List<MacroSolidSurface> prismaList, MacroMesh mesh, MeshLineList.MeshLine[] group)
        {
            foreach (MacroSolidSurface face in prismaList)
            {
                bool b1 = InternCheckTetraFaceArtikel(mesh, face, group[1]);
                bool b2 = InternCheckTetraFaceArtikel(mesh, face, group[2]);
                bool b3 = InternCheckTetraFaceArtikel(mesh, face, group[3]);

                if ((b1 && b2 && b3))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// True when any tetra reports CheckLineToCircel for the coordinates of the three lines;
        /// every element must be a MacroTetraeder for the cast in the foreach.
        /// </summary>
        private bool CheckLineOnOtherTetra(MeshLineList.MeshLine p1, MeshLineList.MeshLine p2, MeshLineList.MeshLine p3, MacroMesh mesh, List<MacroBaseEle> tetraList)
        {
            foreach (MacroTetraeder tetra in tetraList)
            {
                if (tetra.CheckLineToCircel(
                    mesh.coords[p1.NodeIndex].coord,
                    mesh.coords[p2.NodeIndex].coord,
                    mesh.coords[p3.NodeIndex].coord,
                    mesh))
                {
                    return true;
                }
            }
            return false;
        }

        private bool CheckTetraFacesArtikel(MeshLineList.MeshLine p1, MeshLineList.MeshLine p2, MeshLineList.MeshLine p3, MacroMesh mesh, List<MacroBaseEle> tetraList)
        {
            foreach (MacroTetraeder tetra in tetraList)
            {
                foreach (MacroSolidSurface face in tetra.GetFaces())
                {
                    bool b1 = InternCheckTetraFaceArtikel(mesh, face, p1);
                    bool b2 = InternCheckTetraFaceArtikel(mesh, face, p2);
                    bool b3 = InternCheckTetraFaceArtikel(mesh, face, p3);

                    if ((b1 && b2 && b3))
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// True when any face in the list contains the line's node; an empty list gives false.
        /// </summary>
        private bool CheckTetraFaceArtikel(List<MacroSolidSurface> faceList, MacroMesh mesh, MeshLineList.MeshLine aktline)
        {
            foreach (MacroSolidSurface face in faceList)
            {
                if (InternCheckTetraFaceArtikel(mesh, face, aktline))
                {
                    return true;
                }
            }
            return false;
        }

        private bool InternCheckTetraFaceArtikel(MacroMesh mesh, MacroSolidSurface face, MeshLineList.MeshLine aktline)
        {
            // Compares each face node's main index, not the raw coordinate index, with the line's
            // node index. Coordinates that share a main index therefore count as the same node.
            foreach (int index in face.indexList)
            {
                if (mesh.coords[index].Inds.MainIndex == aktline.NodeIndex)
                {
                    return true;
                }
            }
            return false;
        }


        #endregion
    }
}
