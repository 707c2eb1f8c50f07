/*
 * Wraps a computed Solid for one CSG tree node: it stores the node's final transformation and its
 * inverse, the solid's bounds and, for root or leaf nodes only, the valid faces as CsgSolidFace
 * objects. Callers then run RecalcTexcoords or RecalcNormals and TransformToFinal; for the root,
 * ComputeFaceParameters matches each face against the leaf faces and copies or creates face
 * parameters from the best match. GetVisualizationObject builds one geometry node per used
 * material. The nested helpers group coincident vertices to smooth normals and rank face matches
 * by their equality flags. The constructor, ComputeFaceParameters, RecalcTexcoords, RecalcNormals
 * and TransformToFinal log exceptions instead of throwing them.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyOpenSolid;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;

namespace Torvolio.CySolid.Csg {
  public class CsgSolidInfo {
    /// <summary>
    /// The face list is built only for root or leaf nodes. Intermediate nodes keep faces null, so
    /// every face-based method returns or skips for them and only bounds and transforms apply.
    /// </summary>
    public CsgSolidInfo(Solid solid, CsgTreeNode treeNode) {
      this.treeNode = treeNode;
      try {
        // The inverse is computed once here so FinalTransformationInverse does not have to invert
        // on each read.
        finalTransformation = treeNode.GetFinalTransformation();
        finalTransformationInverse = finalTransformation.Inverse();
        bounds = solid.GetBounds();
        if (treeNode.IsRoot || treeNode.IsLeaf) {
          Face[] faces = solid.GetFaces();
          // When the solid has no faces, faces stays null and the constructor returns early.
          // Bounds and transforms are already set at that point.
          if (faces == null) {
            this.faces = null;
            return;
          }
          int faceCount = faces.Length;
          this.faces = new List<CsgSolidFace>(faceCount);
          for (int iFace = 0; iFace < faceCount; iFace++) {
            // A face that throws while being wrapped is logged and skipped. A face whose IsValid
            // is false is dropped, so faces may hold fewer entries than the solid has.
            try {
              CsgSolidFace solidFace = new CsgSolidFace(faces[iFace], this);
              if (solidFace.IsValid)
                this.faces.Add(solidFace);
            }
            catch (Exception ex) {
              Logging.Log(this, ex);
            }
          }
        }
        else {
          this.faces = null;
        }
      }
      catch (Exception ex) {
        Logging.Log(this, ex);
      }
    } // CsgSolidInfo

    /// <summary>
    /// List of all faces of the solid.
    /// </summary>
    public List<CsgSolidFace> Faces {
      get {return faces;}
    } // Faces

    /// <summary>
    /// The bounds of the represented solid.
    /// </summary>
    public IBounds Bounds {
      get {return bounds;}
    } // Bounds

    /// <summary>
    /// The tree node this solid belongs to.
    /// </summary>
    public CsgTreeNode Node {
      get {return treeNode;}
    } // Node

    /// <summary>
    /// The final transformation of the represented solid.
    /// </summary>
    public Matrix4 FinalTransformation {
      get {return finalTransformation;}
    } // FinalTransformation

    /// <summary>
    /// The inverse matrix of the final transformation of the represented solid.
    /// </summary>
    public Matrix4 FinalTransformationInverse {
      get {return finalTransformationInverse;}
    } // FinalTransformationInverse

    /// <summary>
    /// Returns at once when either list is null. For each face, it takes the best-ranked leaf face.
    /// If all contour points match, that face's parameters are copied. Every recorded match carries
    /// a normal flag, so any other match creates new parameters from that leaf face. A face is left
    /// unchanged only when no leaf face shares its normal or inverted normal.
    /// </summary>
    public void ComputeFaceParameters(List<CsgSolidInfo> leafInfos, Transform3DList texTransformList) {
      if (leafInfos == null || faces == null)
        return;
      try {
        foreach (CsgSolidFace solidFace in faces) {
          FaceEqualityComparesResult ecr = GetEqualityComparisonResult(solidFace, leafInfos);
          if (ecr != null) {
            if (ecr.HasAllPoints)
              solidFace.CopyFaceParameters(ecr.Face);
            else if (ecr.HasSomePoints || ecr.HasNormalEquality)
              solidFace.CreateFaceParameters(ecr.Face);
          }
        }
      }
      catch (Exception ex) {
        Logging.Log(this, ex);
      }
    } // ComputeFaceParameters

    public virtual void RecalcTexcoords() {
      try {
        if (faces == null)
          return;
        // A node that is not a CsgNodeSolid keeps mode 0, the same value TextureMode.Normal
        // yields.
        int calcMode = 0;
        CsgNodeSolid nodeSolid = treeNode as CsgNodeSolid;
        if (nodeSolid != null)
          calcMode = GetTexcoordCalculationMode(nodeSolid.TextureModeParams);
        foreach (CsgSolidFace solidFace in faces) {
          for (int iLoop = 0; iLoop < solidFace.Face.loopCount; iLoop++) {
            for (int iVertex = 0; iVertex < solidFace.Face.loops[iLoop].vertexCount; iVertex++)
              solidFace.Face.loops[iLoop].vertices[iVertex].CalculateUV(calcMode);
          }
        }
      }
      catch (Exception ex) {
        Logging.Log(this, ex);
      }
    } // RecalcTexcoords

    /// <summary>
    /// Each vertex normal is first set to its face's plane normal. Coincident vertices are then
    /// grouped and smoothed. This order matters, because the averaging reads the flat normals
    /// written here.
    /// </summary>
    public virtual void RecalcNormals() {
      try {
        if (faces == null)
          return;
        for (int iFace = 0; iFace < faces.Count; iFace++) {
          for (int iLoop = 0; iLoop < faces[iFace].Face.loopCount; iLoop++) {
            for (int iVertex = 0; iVertex < faces[iFace].Face.loops[iLoop].vertexCount; iVertex++) {
              faces[iFace].Face.loops[iLoop].vertices[iVertex].nx = faces[iFace].Plane.Normal.x;
              faces[iFace].Face.loops[iLoop].vertices[iVertex].ny = faces[iFace].Plane.Normal.y;
              faces[iFace].Face.loops[iLoop].vertices[iVertex].nz = faces[iFace].Plane.Normal.z;
            }
          }
        }
        NormalDictionary nd = new NormalDictionary(faces);
        nd.CreateDictionary();
        // AdjustNormals compares this value with the arc cosine of a dot product, so it acts as an
        // angle threshold in radians.
        nd.AdjustNormals(0.5654866776461628);
      }
      catch (Exception ex) {
        Logging.Log(this, ex);
      }
    } // RecalcNormals

    /// <summary>
    /// The matrix is applied in place to the bounds and every face. Each further call transforms
    /// them again, so it must run once per instance.
    /// </summary>
    public virtual void TransformToFinal() {
      try {
        bounds.Transform(finalTransformation);
        if (faces != null) {
          foreach (CsgSolidFace face in faces)
            face.Transform(finalTransformation);
        }
      }
      catch (Exception ex) {
        Logging.Log(this, ex);
      }
    } // TransformToFinal

    /// <summary>
    /// With no faces, an empty geometry node is returned. With no materials, a one-entry list
    /// holding a base material is used, so every face falls back to surface 0.
    /// </summary>
    public ISceneNode GetVisualizationObject(IMaterialList materials) {
      if (faces == null || faces.Count == 0)
        return SceneManager.CreateGeometryNode();
      if (materials == null || materials.Count <= 0) {
        materials = new MaterialList();
        materials.Add(SceneManager.CreateBaseMaterial());
      }
      int matUseCount = 0;
      IGeometryNode[] geometryNodes = new IGeometryNode[materials.Count];
      // In the first pass, one geometry node is created per surface number in use. A number
      // outside the material range maps to 0. For example, with 3 materials, faces on surfaces 2
      // and 5 produce nodes 0 and 2.
      foreach (CsgSolidFace face in faces) {
        int iSurf = face.Face.SurfaceNb;
        if (iSurf < 0 || iSurf >= materials.Count)
          iSurf = 0;
        if (geometryNodes[iSurf] == null) {
          geometryNodes[iSurf] = SceneManager.CreateGeometryNode();
          geometryNodes[iSurf].Material = materials[iSurf];
          geometryNodes[iSurf].SolidMaterialIndex = iSurf;
          matUseCount++;
        }
      }
      foreach (CsgSolidFace face in faces) {
        // Faces without loops, or with fewer than 3 outer vertices, add no geometry. Their node
        // from the first pass still exists.
        if (face.Face.loops == null || face.Face.loops.Length < 1 || face.Face.loops[0].vertexCount < 3)
          continue;
        int iSurf = face.Face.SurfaceNb;
        if (iSurf < 0 || iSurf >= materials.Count)
          iSurf = 0;
        if (face.Face.loopCount == 1) {
          foreach (Vertex vtx in face.Face.loops[0].vertices) {
            // Normals are passed negated for every vertex, both in the outer loop and in the hole
            // loops.
            geometryNodes[iSurf].AddVertex(vtx.x, vtx.y, vtx.z, -vtx.nx, -vtx.ny, -vtx.nz, vtx.u, vtx.v);
          }
        }
        else {
          foreach (Vertex vtx in face.Face.loops[0].vertices) {
            geometryNodes[iSurf].AddVertex(vtx.x, vtx.y, vtx.z, -vtx.nx, -vtx.ny, -vtx.nz, vtx.u, vtx.v);
          }
          for (int iLoop = 1; iLoop < face.Face.loopCount; iLoop++) {
            foreach (Vertex vtx in face.Face.loops[iLoop].vertices) {
              // Loop 0 is the outer contour, so loop 1 becomes hole 0, loop 2 becomes hole 1, and
              // so on.
              geometryNodes[iSurf].AddHoleVertex(iLoop - 1, vtx.x, vtx.y, vtx.z, -vtx.nx, -vtx.ny, -vtx.nz, vtx.u, vtx.v);
            }
          }
        }
        geometryNodes[iSurf].AddFace();
      }
      ISceneNode rootNode = null;
      // When exactly one material is used, its geometry node itself is returned. Otherwise the
      // nodes are added to a group node in material-index order.
      if (matUseCount == 1) {
        for (int iMat = 0; iMat < materials.Count; iMat++) {
          if (geometryNodes[iMat] != null) {
            rootNode = geometryNodes[iMat];
            break;
          }
        }
      }
      else {
        rootNode = SceneManager.CreateGroupNode();
        for (int iMat = 0; iMat < materials.Count; iMat++) {
          if (geometryNodes[iMat] != null)
            rootNode.AddChild(geometryNodes[iMat]);
        }
      }
      return rootNode;
    } // GetVisualizationObject

    internal void GetVisualizationObjectInternal() {
    }

    /// <summary>
    /// Normal gives 0. Planar gives 2 when CylinderTopBottomPlanar is set and 1 otherwise.
    /// Cylindrical gives 3. Any other mode gives 0.
    /// </summary>
    internal static int GetTexcoordCalculationMode(TextureModeParams mode) {
      switch (mode.Mode) {
      case TextureMode.Normal:
        break;
      case TextureMode.Planar:
        if (mode.CylinderTopBottomPlanar)
          return 2;
        return 1;
      case TextureMode.Cylindrical:
        return 3;
      default:
        return 0;
      }
      return 0;
    }

    /// <summary>
    /// Each leaf face gets flags for normal direction, plane offset and shared points. Leaf faces
    /// matching neither the normal nor the inverted normal are ignored. The results are sorted
    /// ascending by flag value and the last one is returned, so the ranking follows the enum's
    /// underlying values.
    /// </summary>
    private static FaceEqualityComparesResult GetEqualityComparisonResult(CsgSolidFace solidFace, 
      List<CsgSolidInfo> leafSolidInfos) {
      if (solidFace == null || leafSolidInfos == null || leafSolidInfos.Count == 0)
        return null;
      List<FaceEqualityComparesResult> ecrs = new List<FaceEqualityComparesResult>();
      foreach (CsgSolidInfo leafSolidInfo in leafSolidInfos) {
        if (leafSolidInfo.faces == null)
          continue;
        foreach (CsgSolidFace leafSolidFace in leafSolidInfo.faces) {
          // If this face has no contours, no result is recorded for any leaf face and the method
          // returns null.
          if (solidFace.Poly.ContourCount == 0)
            continue;
          FaceEqualityFlags flags = FaceEqualityFlags.None;
          if (solidFace.Plane.Normal.NearEqual(leafSolidFace.Plane.Normal))
            flags |= FaceEqualityFlags.Normal;
          else if (solidFace.Plane.Normal.NearEqual(leafSolidFace.PlaneNormalInverted))
            flags |= FaceEqualityFlags.NormalInverted;
          if (flags == FaceEqualityFlags.None)
            continue;
          // Plane is set only for a same-direction normal with a near-equal D. Otherwise matching
          // absolute D gives PlaneDistance. For example, D = 2 against D = -2 with an inverted
          // normal gives NormalInverted plus PlaneDistance.
          if (Util.NearEqual(solidFace.Plane.D, leafSolidFace.Plane.D) &&
            flags == FaceEqualityFlags.Normal) {
            flags |= FaceEqualityFlags.Plane;
          }
          else if (Util.NearEqual(Util.Abs(solidFace.Plane.D), Util.Abs(leafSolidFace.Plane.D))) {
            flags |= FaceEqualityFlags.PlaneDistance;
          }
          // SomePoints needs only a shared point in the first contours. AllPoints also needs equal
          // contour counts and every contour matching point for point.
          if (solidFace.Poly.Contours[0].AnyPointsEqual(leafSolidFace.Poly.Contours[0], true)) {
            flags |= FaceEqualityFlags.SomePoints;
            if (solidFace.Poly.ContourCount == leafSolidFace.Poly.ContourCount) {
              bool allPointsEqual = true;
              for (int iCont = 0; iCont < solidFace.Poly.ContourCount; iCont++) {
                if (!solidFace.Poly.Contours[iCont].AllPointsEqual(leafSolidFace.Poly.Contours[iCont], true)) {
                  allPointsEqual = false;
                  break;
                }
              }
              if (allPointsEqual)
                flags |= FaceEqualityFlags.AllPoints;
            }
          }
          ecrs.Add(new FaceEqualityComparesResult(leafSolidFace, flags));
        }
      }
      ecrs.Sort(FaceEqualityResultsComparer.Instance);
      if (ecrs.Count > 0)
        return ecrs[ecrs.Count - 1];
      return null;
    } // GetEqualityComparisonResult

    private readonly CsgTreeNode treeNode;
    private readonly IBounds bounds;
    private readonly List<CsgSolidFace> faces;
    private readonly Matrix4 finalTransformation;
    private readonly Matrix4 finalTransformationInverse;

    /// <summary>
    /// Addresses one vertex by its face, loop and vertex position within a CsgSolidFace list.
    /// Equals compares that vertex's coordinates with the tolerance of Util.NearEqual.
    /// </summary>
    internal struct VertexIndex {
      internal VertexIndex(int iFace, int iLoop, int iVertex) {
        this.iFace = iFace;
        this.iLoop = iLoop;
        this.iVertex = iVertex;
      } // VertexIndex

      internal bool Equals(List<CsgSolidFace> solidFaces,
        double x, double y, double z) {
          return Util.NearEqual(solidFaces[iFace].Face.loops[iLoop].vertices[iVertex].x, x) &&
            Util.NearEqual(solidFaces[iFace].Face.loops[iLoop].vertices[iVertex].y, y) &&
            Util.NearEqual(solidFaces[iFace].Face.loops[iLoop].vertices[iVertex].z, z);
      } // Equals

      internal int iFace;
      internal int iLoop;
      internal int iVertex;
    } // VertexIndex

    /// <summary>
    /// Holds the positions of all vertices that share one location. The initial capacity is 4.
    /// </summary>
    internal class VertexIndices : List<VertexIndex> {
      internal VertexIndices(VertexIndex vertexIndex) : base(4) {
        Add(vertexIndex);
      } // VertexIndices

      internal bool EqualsAtIndex0(List<CsgSolidFace> faces, 
        double x, double y, double z) {
        if (Count == 0)
          return false;
        return this[0].Equals(faces, x, y, z);
      } // EqualsAtIndex0

      /// <summary>
      /// Sums the group's normals, normalizes the sum, and replaces each normal whose angle to that
      /// average is below the threshold. For example, (1,0,0) and (0,1,0) average to about
      /// (0.707,0.707,0). Each is about 0.785 rad away, so with the RecalcNormals threshold both
      /// stay unchanged and the edge stays sharp.
      /// </summary>
      internal void AdjustNormals(List<CsgSolidFace> solidFaces, double angle) {
        // A lone vertex has nothing to average with, so it keeps its normal.
        if (Count <= 1)
          return;
        Vector3 n = new Vector3();
        foreach (VertexIndex vi in this) {
          n.x += solidFaces[vi.iFace].Face.loops[vi.iLoop].vertices[vi.iVertex].nx;
          n.y += solidFaces[vi.iFace].Face.loops[vi.iLoop].vertices[vi.iVertex].ny;
          n.z += solidFaces[vi.iFace].Face.loops[vi.iLoop].vertices[vi.iVertex].nz;
        }
        n.Normalize();
        foreach (VertexIndex vi in this) {
          if (Util.ACos(n.DotProduct(new Vector3(
            solidFaces[vi.iFace].Face.loops[vi.iLoop].vertices[vi.iVertex].nx,
            solidFaces[vi.iFace].Face.loops[vi.iLoop].vertices[vi.iVertex].ny,
            solidFaces[vi.iFace].Face.loops[vi.iLoop].vertices[vi.iVertex].nz))) < angle) {
            solidFaces[vi.iFace].Face.loops[vi.iLoop].vertices[vi.iVertex].nx = n.x;
            solidFaces[vi.iFace].Face.loops[vi.iLoop].vertices[vi.iVertex].ny = n.y;
            solidFaces[vi.iFace].Face.loops[vi.iLoop].vertices[vi.iVertex].nz = n.z;
          }
        }
      } // AdjustNormals
    } // VertexIndices

    /// <summary>
    /// A sorted list keyed by vertex through the tolerant VertexComparer, so vertices at nearly the
    /// same position share one key and one VertexIndices group.
    /// </summary>
    internal class NormalDictionary : SortedList<Vertex, VertexIndices> {
      private readonly List<CsgSolidFace> solidFaces;

      internal NormalDictionary(List<CsgSolidFace> solidFaces) : base(
        VertexComparer.Instance) {
        this.solidFaces = solidFaces;
      } // NormalDictionary

      internal void CreateDictionary() {
        for (int iFace = 0; iFace < solidFaces.Count; iFace++) {
          for (int iLoop = 0; iLoop < solidFaces[iFace].Face.loopCount; iLoop++) {
            for (int iVertex = 0; iVertex < solidFaces[iFace].Face.loops[iLoop].vertexCount; iVertex++) {
              // An existing key gets the new position appended to its group in place. Otherwise a
              // new group is started with this vertex as its key.
              int iPos = this.IndexOfKey(solidFaces[iFace].Face.loops[iLoop].vertices[iVertex]);
              if (iPos >= 0)
                Values[iPos].Add(new VertexIndex(iFace, iLoop, iVertex));
              else
                Add(solidFaces[iFace].Face.loops[iLoop].vertices[iVertex], 
                  new VertexIndices(new VertexIndex(iFace, iLoop, iVertex)));
            }
          }
        }
      } // CreateDictionary

      internal void AdjustNormals(double angle) {
        foreach (VertexIndices vertexIndices in Values)
          vertexIndices.AdjustNormals(solidFaces, angle);
      } // AdjustNormals
    } // NormalDictionary

    /// <summary>
    /// Returns 0 when all three coordinates are near equal. Otherwise it orders by one coordinate:
    /// z when x and y match, x when y and z match, y when x and z match, y when only x matches, and
    /// x in all other cases. For example, (0,0,1) against (0,0,2) gives -1.
    /// </summary>
    private class VertexComparer : IComparer<Vertex> {
      public int Compare(Vertex a, Vertex b) {
        bool xNearEqual = Util.NearEqual(a.x, b.x);
        bool yNearEqual = Util.NearEqual(a.y, b.y);
        bool zNearEqual = Util.NearEqual(a.z, b.z);
        if (xNearEqual && yNearEqual && zNearEqual)
          return 0;
        if (xNearEqual && yNearEqual) {
          if (a.z < b.z)
            return -1;
          return 1;
        }
        if (yNearEqual && zNearEqual) {
          if (a.x < b.x)
            return -1;
          return 1;
        }
        if (xNearEqual && zNearEqual) {
          if (a.y < b.y)
            return -1;
          return 1;
        }
        if (xNearEqual) {
          if (a.y < b.y)
            return -1;
          return 1;
        }
        if (a.x < b.x)
          return -1;
        return 1;
      } // Compare

      internal static readonly VertexComparer Instance = new VertexComparer();
    } // VertexComparer

    /// <summary>
    /// Pairs a leaf face with the flags it earned. HasNormalEquality is true for either the Normal
    /// or the NormalInverted flag.
    /// </summary>
    private class FaceEqualityComparesResult {
      internal readonly CsgSolidFace Face;
      internal readonly FaceEqualityFlags Flags;

      internal FaceEqualityComparesResult(CsgSolidFace face, 
        FaceEqualityFlags flags) {
        Face = face;
        Flags = flags;
      } // FaceEqualityComparesResult

      internal bool HasAllPoints {
        get {
          return (Flags & FaceEqualityFlags.AllPoints) ==
            FaceEqualityFlags.AllPoints;
        }
      } // HasAllPoints

      internal bool HasSomePoints {
        get {
          return (Flags & FaceEqualityFlags.SomePoints) ==
            FaceEqualityFlags.SomePoints;
        }
      } // HasSomePoints

      internal bool HasNormalEquality {
        get {
          return (Flags & FaceEqualityFlags.Normal) ==
            FaceEqualityFlags.Normal ||
            (Flags & FaceEqualityFlags.NormalInverted) ==
            FaceEqualityFlags.NormalInverted;
        }
      } // HasNormalEquality
    } // FaceEqualityComparesResult

    /// <summary>
    /// Compares results by the underlying value of their flags, so after an ascending sort the last
    /// entry has the highest value.
    /// </summary>
    private class FaceEqualityResultsComparer : IComparer<FaceEqualityComparesResult> {
      public int Compare(FaceEqualityComparesResult result1, 
        FaceEqualityComparesResult result2) {
        return result1.Flags.CompareTo(result2.Flags);
      } // Compare

      internal static readonly FaceEqualityResultsComparer Instance =
        new FaceEqualityResultsComparer();
    } // FaceEqualityResultsComparer
  } // CsgSolidInfo
} // namespace Torvolio.CySolid.Csg
