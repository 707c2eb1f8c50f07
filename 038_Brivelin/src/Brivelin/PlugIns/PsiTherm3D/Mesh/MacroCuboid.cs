/*
 * Represents one eight-node hexahedral block of the macro mesh, whose node indices point into the
 * coords list of the detail's MacroMesh. Everything geometric is derived from the nodes array
 * through GetFaces, which rebuilds six quad faces in a fixed order on every call.
 * SetBoundaryFaceInfos stores the positions of boundary faces in that order in boundaryFaceInds,
 * and the boundary queries and serialization read them back. The block can be drawn as edge lines,
 * turned into a visual solid, split into six tetrahedra or passed on whole as one prism element.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Brivelin.CyType;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.Database;
using Brivelin.CyAEC.DB;
using Brivelin.CyAEC;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.CyNc;
using Brivelin.CyNc.Geometry;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath;
using Brivelin.CySolid;

namespace Brivelin.PlugIns.PsiTherm3D.Mesh
{
    [Serializable]
    public class MacroCuboid : MacroBaseEle, ISerializable
    {
        // ein Quader VERTIKAL ist hier so interpretiert: Node 0,1,2,3 = Grundflaeche; grundflaeche auch mit Node 4,5,6,7 
        // nach oben verbunden in der Reihenfolge
        int[]   boundaryFaceInds;

        /// <summary>
        /// Only allocates the eight node slots, all zero; the positional constructor or
        /// deserialization must fill them before faces or lines are built.
        /// </summary>
        public MacroCuboid(ISuperElement3D parent)
            : base(parent)
        {
            nodes = new int[8];
        }

        /// <summary>
        /// A static switch shared by every instance that picks which six-tetrahedron split
        /// CutUpToTetraederFromCuboid uses; while false, the first scheme runs.
        /// </summary>
        static bool fl = false; // nur fuer testzwecke

        /// <summary>
        /// Stores n1..n8 into nodes[0..7] unchanged, so callers must pass the bottom ring 0-3 and
        /// then the top ring 4-7 in matching order, as the layout comment above describes.
        /// </summary>
        public MacroCuboid(ISuperElement3D parent, int n1, int n2, int n3, int n4, int n5, int n6, int n7, int n8)
            : this(parent)
        {
            nodes[0] = n1;
            nodes[1] = n2;
            nodes[2] = n3;
            nodes[3] = n4;
            nodes[4] = n5;
            nodes[5] = n6;
            nodes[6] = n7;
            nodes[7] = n8;
        }

        #region ISerializable Members

        protected MacroCuboid(SerializationInfo info, StreamingContext context)
            : base(info, context)
         {
            // Any exception while reading the boundary index array is swallowed, leaving
            // boundaryFaceInds null, so IsOnBoundary reports false for such a block.
            try
            {
                boundaryFaceInds = (int[])info.GetValue(A.HXL.L(27708), typeof(int[]));
            }
            catch
            { }
        }

        /// <summary>
        /// Exposes the stored array itself, not a copy; the values are positions in the GetFaces
        /// order, not mesh node numbers.
        /// </summary>
        public int[] BoundaryFaceInds
        {
            get
            {
                return boundaryFaceInds;
            }
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            // Written under the same key the deserialization constructor reads, so both must stay
            // in step.
            info.AddValue(A.HXL.L(27708), boundaryFaceInds);
        }
        #endregion

        #region super class overrides

        /// <summary>
        /// Looks up each of the eight nodes in the mesh that belongs to the parent's parent detail
        /// element, then draws the twelve cuboid edges.
        /// </summary>
        public override void GetColorLines(ISceneNode childVisuObject, Color4 color)
        {
            MacroMesh macroMesh = ((parent as AECElement).Parent as PsiDetail3DElement).DataMacroMesh;
            Vector3[] nodeCoord = new Vector3[] {   (macroMesh.coords[nodes[0]] as MeshNode).coord, 
                                                    (macroMesh.coords[nodes[1]] as MeshNode).coord, 
                                                    (macroMesh.coords[nodes[2]] as MeshNode).coord,
                                                    (macroMesh.coords[nodes[3]] as MeshNode).coord,
                                                    (macroMesh.coords[nodes[4]] as MeshNode).coord, 
                                                    (macroMesh.coords[nodes[5]] as MeshNode).coord, 
                                                    (macroMesh.coords[nodes[6]] as MeshNode).coord,
                                                    (macroMesh.coords[nodes[7]] as MeshNode).coord };

            // Each pass draws one bottom edge, the matching top edge and one vertical edge, so
            // four passes give all twelve edges; for i = 3, nextInd wraps to 0 and the lines are
            // 3-0, 7-4 and 3-7.
            for (int i = 0; i < 4; i++)
            {
                int nextInd = (i + 1) % 4;
                CreateColoredLine(nodeCoord[i], nodeCoord[nextInd], childVisuObject, color);
                CreateColoredLine(nodeCoord[i + 4], nodeCoord[nextInd + 4], childVisuObject, color);
                CreateColoredLine(nodeCoord[i], nodeCoord[i + 4], childVisuObject, color);
            }
        }

        /*  Baustein-Definition, ungedrehtes Koordinatensystem:
         *  (Quader senkrecht (nachher z-parallel) orientiert, da z-Achse nach oben, gedreht um 90 Grad
         *  im GZS geg.d. Drischersrichtung; vereinfachend auch eingezeichnet mit Seiten normal)
         * 
         *          4****************7
         *          *               *
         *          *               *
         *          *               *
         *          *               *
         *          *               *
         *          *               *
         *          5****************6
         * 
         *          0****************3
         *          *               *
         *          *               *
         *          *               *
         *          *               *
         *          *               *
         *          *               *
         *          1****************2
         */ 
        public override MacroSolidSurface[] GetFaces()
        {
            // Without nodes an empty array comes back, which GetIntegrity treats as a broken
            // element.
            if (nodes == null)
                return new List<MacroSolidSurface>().ToArray();

            // Face order is fixed: 0 is the bottom, 1 to 4 the sides, 5 the top; boundaryFaceInds
            // relies on this order staying the same.
            MacroSolidSurface[] faces = new MacroSolidSurface[] {new MacroSolidSurface(new int[4]), new MacroSolidSurface(new int[4]), 
                                                                new MacroSolidSurface(new int[4]), new MacroSolidSurface(new int[4]),
                                                                new MacroSolidSurface(new int[4]), new MacroSolidSurface(new int[4])};
            // Typ einheitlich 0
            for (int i = 0; i < 6; i++)
            {
                faces[0].type = 0;
            }

            // The bottom is filled in reverse, nodes 3,2,1,0, while the top runs 4,5,6,7, so the
            // two caps are listed with opposite winding.
            for (int p = 0; p < 4; p++)
            {
                faces[0].indexList[p] = nodes[3 - p];
                faces[5].indexList[p] = nodes[p + 4];
            }
            // Side face pp runs along bottom edge pp to next and back along the top; for pp = 0 it
            // is nodes 0,1,5,4 and for pp = 3 it is 3,0,4,7.
            for (int pp = 0; pp < 4; pp++)
            {
                int next = (pp + 1) % 4;
                faces[pp + 1].indexList[0] = nodes[pp];
                faces[pp + 1].indexList[1] = nodes[next];
                faces[pp + 1].indexList[2] = nodes[next + 4];
                faces[pp + 1].indexList[3] = nodes[pp + 4];
            }
            return faces;
        }

        /// <summary>
        /// Builds a MacroSolid from all faces; with nodes null GetFaces yields 0 faces, fewer than
        /// 4, so nodes is cleared and false returned with solid left null.
        /// </summary>
        internal override bool GetIntegrity(out MacroSolid solid)
        {
            solid = null;
            MacroSolidSurface[] surfaces = GetFaces();
            if (surfaces == null)
                return true;
            if (surfaces.Length < 4)
            {
                nodes = null;
                return false;
            }
            // Surfaces are fed between AdditionBegin and AdditionEnd, and that bracket is kept
            // around the loop.
            solid = new MacroSolid(parent);
            solid.AdditionBegin();
            for (int i = 0; i < surfaces.Length; i++)
                solid.AdditionOfSurface(surfaces[i].indexList);
            solid.AdditionEnd();
            return true;
        }

        /// <summary>
        /// Draws the closed outline of every face that the mesh reports as lying on its bound, one
        /// line per consecutive node pair including the wrap back to the first node.
        /// </summary>
        public override void GetColorLinesOfBoundFaces(bool local, ISceneNode childVisuObject, Color4 color)
        {
            MacroMesh macroMesh = parent.ParentDetail.DataMacroMesh;
            MacroSolidSurface[] faces = GetFaces();
            foreach (MacroSolidSurface face in faces)
            {
                bool useIt = macroMesh.IsOnBound(face);
                if (useIt)
                {
                    for (int i = 0; i < face.indexList.Length; i++)
                    {
                        int nextInd = (i + 1) % face.indexList.Length;
                        CreateColoredLine((macroMesh.coords[face.indexList[i]] as MeshNode).coord, (macroMesh.coords[face.indexList[nextInd]] as MeshNode).coord, childVisuObject, color);
                    }
                }
            }
        }

        /// <summary>
        /// Hands all six faces to the shared base routine.
        /// </summary>
        public override void RemoveShortEdges(int typ, MeshSuperElement meshEle)
        {
            RemoveShortEdgesBase(typ, GetFaces(), meshEle);
        }

        /// <summary>
        /// Matches this block's boundary faces to faces of the super element and records which face
        /// positions were matched; returns how many, or 0 on any exception.
        /// </summary>
        public override int SetBoundaryFaceInfos(Poly3ExList superEleFaces)
        {
            try
            {
                MacroMesh macroMesh = parent.ParentDetail.DataMacroMesh;
                bool isRelevant = false;
                MacroSolidSurface[] faces = GetFaces();
                // Cleared before anything else so a list from an earlier call cannot survive when
                // no face matches.
                boundaryFaceInds = null; // loeschen auf alle Faelle !!
                foreach (MacroSolidSurface face in faces)
                {
                    bool isBoundary = macroMesh.IsOnBound(face);
                    if (isBoundary)
                    {
                        isRelevant = true;
                        break;
                    }
                }
                // A first pass only tests whether any face is on the bound; when none is, the
                // second pass is skipped and the result is 0.
                if (isRelevant)
                {
                    List<int> indexBuffer = new List<int>();
                    int index = 0;
                    foreach (MacroSolidSurface face in faces)
                    {
                        bool isBoundary = macroMesh.IsOnBound(face);
                        if (isBoundary)
                        {
                            // The face's diagonal, corners 0 and 2, is looked up among the super
                            // element faces with a tolerance of 1e-6 to find the polygon it lies
                            // on.
                            Poly3 poly = IsEdgeOnPolyEx((macroMesh.coords[face.indexList[0]] as MeshNode).coord, (macroMesh.coords[face.indexList[2]] as MeshNode).coord,
                                                        superEleFaces, 1e-6);
                            // Face data is written and the index kept only when the normals check
                            // passes; a face on the bound that fails it is left out.
                            if (ValidateBoundNormals(poly, face, macroMesh))
                            {
                                SetBoundaryFaceData(macroMesh, face, poly);
                                indexBuffer.Add(index);
                            }
                        }
                        // The counter advances for every face, matched or not, so stored values
                        // are positions 0 to 5 in the GetFaces order.
                        index = index + 1;
                    }
                    if (indexBuffer.Count > 0)
                    {
                        boundaryFaceInds = new int[indexBuffer.Count];
                        for (int i = 0; i < indexBuffer.Count; i++)
                            boundaryFaceInds[i] = indexBuffer[i];
                    }
                }

                // Returns 0 both when no face matched and when the block has no boundary face at
                // all.
                return boundaryFaceInds == null ? 0 : boundaryFaceInds.Length;

            }
            catch
            {
                return 0;
            }
        }

        /// <summary>
        /// Indexes the passed array, not GetFaces; every face without a neighbor is recorded, and
        /// with none the field stays null and 0 is returned.
        /// </summary>
        public override int SetBoundaryFaceInfos(MacroSolidSurface[] faces)
        {
            boundaryFaceInds = null;
            List<int> faceInds = new List<int>();
            for (int i = 0; i < faces.Length; i++)
            {
                if (faces[i].hasNeighbor == false)
                    faceInds.Add(i);
            }
            if (faceInds.Count > 0)
                boundaryFaceInds = faceInds.ToArray();
            return faceInds.Count;
        }

        /// <summary>
        /// False both for a null array and for an empty one.
        /// </summary>
        public override bool IsOnBoundary
        {
            get
            {
                return boundaryFaceInds == null ? false : boundaryFaceInds.Length == 0 ? false : true;
            }
        }

        /// <summary>
        /// Rebuilds the faces and picks those at the stored positions; an out-of-range index or a
        /// missing mesh ends in the catch, returning an empty list rather than a partial one.
        /// </summary>
        public override List<MacroSolidSurface> GetBoundarySurfaces()
        {
            List<MacroSolidSurface> boundarySurfaces = new List<MacroSolidSurface>();
            try
            {
                if (boundaryFaceInds == null)
                    return new List<MacroSolidSurface>();
                if (boundaryFaceInds.Length == 0)
                    return new List<MacroSolidSurface>();
                MacroMesh macroMesh = parent.ParentDetail.DataMacroMesh;
                MacroSolidSurface[] faces = GetFaces();
                foreach (int index in boundaryFaceInds)
                {
                    boundarySurfaces.Add(faces[index]);
                }
            }
            catch
            {
                return new List<MacroSolidSurface>();
            }

            return boundarySurfaces;
        }

        /// <summary>
        /// Same selection as GetBoundarySurfaces, but each chosen face is turned into a polygon by
        /// the mesh; any failure yields an empty list.
        /// </summary>
        public override List<Poly3> GetBoundaryFacePolys()
        {
            List<Poly3> bFacePolys = new List<Poly3>();
            try
            {
                if (boundaryFaceInds == null)
                    return new List<Poly3>();
                if (boundaryFaceInds.Length == 0)
                    return new List<Poly3>();
                MacroMesh macroMesh = parent.ParentDetail.DataMacroMesh;
                MacroSolidSurface[] faces = GetFaces();
                foreach (int index in boundaryFaceInds)
                {
                    bFacePolys.Add(macroMesh.GetPoly(faces[index]));
                }
            }
            catch
            {
                return new List<Poly3>();
            }

            return bFacePolys;
        }

        #endregion

        #region IMacroGeometry members

        /// <summary>
        /// The mesh, the six faces and the caller's center are passed on to the base routine, which
        /// may change center through the ref.
        /// </summary>
        public override Solid GetVisuSolid(ref Vector3 center)
        {
            return GetColorSolid(parent.ParentDetail.DataMacroMesh, GetFaces(), ref center);
        }
        public void CutUpToTetraederFromCuboid(ISuperElement3D superEle, List<MacroBaseEle> cutUpList)
        {
            
            // Both schemes give six tetrahedra by cutting the cuboid into two triangular prisms
            // and each prism into three; this one cuts along the diagonal plane through nodes 0,
            // 2, 6 and 4, first covering prism 0-1-2/4-5-6, then 0-2-3/4-6-7.
            if (fl == false)
            {
                int[] n = nodes;
                MacroTetraeder tetraeder = new MacroTetraeder(superEle, n[0], n[1], n[2], n[4], true);
                cutUpList.Add(tetraeder);
                tetraeder = new MacroTetraeder(superEle, n[1], n[2], n[4], n[5], true);
                cutUpList.Add(tetraeder);
                tetraeder = new MacroTetraeder(superEle, n[4], n[5], n[2], n[6], true);
                cutUpList.Add(tetraeder);
                tetraeder = new MacroTetraeder(superEle, n[0], n[2], n[3], n[4], true);
                cutUpList.Add(tetraeder);
                tetraeder = new MacroTetraeder(superEle, n[4], n[2], n[3], n[6], true);
                cutUpList.Add(tetraeder);
                tetraeder = new MacroTetraeder(superEle, n[4], n[6], n[3], n[7], true);
                cutUpList.Add(tetraeder);
            }
            else
            {
                //neues hex to tetra
                int[] n = nodes;
                /*              3
                *                  /|\
                *                 / | \
                *                1  |  2 
                *                 \ | /
                *                  \|/
                *                  0
                *
                */
                MacroTetraeder tetraeder = new MacroTetraeder(superEle, n[1], n[3], n[0], n[5], true);
                // This scheme cuts along the plane through nodes 1, 3, 7 and 5, the first three
                // tetrahedra filling prism 0-1-3/4-5-7 and the next three prism 1-2-3/5-6-7.
                cutUpList.Add(tetraeder);
                tetraeder = new MacroTetraeder(superEle, n[3], n[0], n[5], n[7], true);
                cutUpList.Add(tetraeder);
                tetraeder = new MacroTetraeder(superEle, n[5], n[7], n[0], n[4], true);
                cutUpList.Add(tetraeder);
                tetraeder = new MacroTetraeder(superEle, n[1], n[2], n[3], n[7], true);
                cutUpList.Add(tetraeder);
                tetraeder = new MacroTetraeder(superEle, n[7], n[1], n[2], n[5], true);
                cutUpList.Add(tetraeder);
                tetraeder = new MacroTetraeder(superEle, n[7], n[5], n[2], n[6], true);
                cutUpList.Add(tetraeder);
            }
        }

        /// <summary>
        /// The new tetrahedra get the super element referenced by meshEle, not this block's own
        /// parent.
        /// </summary>
        public override void CutUpToTetraeder(MeshSuperElement meshEle, List<MacroBaseEle> cutUpList)
        {
            CutUpToTetraederFromCuboid(meshEle.SuperEleRef, cutUpList);
        }

        public override void CutUpToFEM(MeshSuperElement meshEle, List<MacroBaseEle> cutUpList, ref int cntTetraeder, ref int cntPrism8)
        {
            // The cuboid is not split here; its whole node array goes into one MacroPrism8 under
            // the same parent, and only the prism counter grows while cntTetraeder is left as it
            // was.
            MacroPrism8 prism = new MacroPrism8(parent, nodes);
            cutUpList.Add(prism);
            cntPrism8 = cntPrism8 + 1;
        }

        #endregion

    }
}
