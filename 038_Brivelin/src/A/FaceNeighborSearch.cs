/*
 * Marks which faces of mesh elements are matched by a face of another element, working over the
 * super elements given at construction. GetElementFaces runs Build, which groups the faces of each
 * non-boundary element by super element. Build then records every directed face edge in a per-node
 * table and runs FindNeighbor on each face. FindNeighbor uses that table to reach only elements
 * sharing a node with the face, and sets hasNeighbor on both faces of a matched pair, so results
 * live in the face objects as well as in the returned dictionary. The edge table is rebuilt on
 * every call and dropped by Dispose.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PlugIns.PsiTherm3D.Mesh;

namespace A
{
  internal class FaceNeighborSearch : IDisposable
  {
    internal List<MeshSuperElement> superElements = new List<MeshSuperElement>();
    private MacroMesh macroMesh;
    /// <summary>
    /// Indexed by node number from macroMesh.coords; each entry lists the directed edges starting
    /// at that node and the elements whose faces use them. Null until Build runs, and again after
    /// Dispose.
    /// </summary>
    private FaceNeighborSearch.NodeEdges[] nodeEdges;
    /// <summary>
    /// Maps each super element reference to the face sets of its non-boundary elements. Each Build
    /// clears and refills this same dictionary, and GetElementFaces returns it directly.
    /// </summary>
    private Dictionary<ISuperElement3D, List<FaceNeighborSearch.ElementFaces>> elementFaces;
    
    public FaceNeighborSearch(MacroMesh mesh, List<MeshSuperElement> elements)
    {
        this.macroMesh = mesh;
        this.superElements = elements;
        this.elementFaces = new Dictionary<ISuperElement3D, List<FaceNeighborSearch.ElementFaces>>();
    }
    
    public void Dispose() => this.nodeEdges = null;
    
    public Dictionary<ISuperElement3D, List<FaceNeighborSearch.ElementFaces>> GetElementFaces()
    {
      // Rebuilds on each call, so every hasNeighbor flag is reset and recomputed from the current
      // mesh.
      this.Build();
      return this.elementFaces;
    }
    
    /// <summary>
    /// Casting through uint keeps the sign bit as an ordinary bit. Example: type 3 with flag 1
    /// gives 3 &amp; 1 = 1, true; type 2 gives 0, false.
    /// </summary>
    private static bool HasFlag(int value, uint flag) => ((long) (uint) value & (long) flag) != 0L;
    
    /// <summary>
    /// An element counts as boundary only when every one of its nodes carries flag bit 1; the first
    /// unflagged node returns false. MacroSolid elements throw instead of being classified.
    /// </summary>
    private bool IsBoundaryElement(MacroBaseEle element, MacroMesh mesh)
    {
      if (element is MacroSolid)
        throw new Exception(HXL.L(28063) + element.GetType().ToString());
      foreach (int node in element.nodes)
      {
        if (!FaceNeighborSearch.HasFlag(mesh.coords[node].type, 1U))
          return false;
      }
      return true;
    }
    
    private void Build()
    {
      int nodeCount = this.macroMesh.coords.Count;
      this.elementFaces.Clear();
      // One empty edge list per coordinate, so every face node index must be below nodeCount or
      // the edge pass throws.
      this.nodeEdges = new FaceNeighborSearch.NodeEdges[nodeCount];
      for (int index = 0; index < nodeCount; ++index)
        this.nodeEdges[index] = new FaceNeighborSearch.NodeEdges();
      List<FaceNeighborSearch.ElementFaces> allElements = new List<FaceNeighborSearch.ElementFaces>();
      foreach (MeshSuperElement meshSuperElement in this.superElements)
      {
        List<FaceNeighborSearch.ElementFaces> superElementFaces = new List<FaceNeighborSearch.ElementFaces>();
        foreach (MacroBaseEle macroBaseEle in meshSuperElement.SuperEleRef.MeshMacroEleList)
        {
          // Boundary elements are left out of both lists, so their faces never enter the edge
          // table and are never candidates.
          if (!this.IsBoundaryElement(macroBaseEle, this.macroMesh))
          {
            FaceNeighborSearch.ElementFaces faces = new FaceNeighborSearch.ElementFaces(macroBaseEle, macroBaseEle.GetFaces());
            superElementFaces.Add(faces);
            allElements.Add(faces);
          }
        }
        // Add throws if two super elements share the same SuperEleRef.
        this.elementFaces.Add(meshSuperElement.SuperEleRef, superElementFaces);
      }
      foreach (FaceNeighborSearch.ElementFaces element in allElements)
      {
        foreach (MacroSolidSurface face in element.Faces)
        {
          // Flags are reset here, and this whole loop finishes before any FindNeighbor call,
          // because FindNeighbor also sets the flag on the matched face of another element.
          face.hasNeighbor = false;
          for (int index = 0; index < face.indexList.Length; ++index)
          {
            // The modulo closes the polygon: indexList [4, 7, 9] records the edges 4 to 7, 7 to 9
            // and 9 to 4.
            int nextIndex = (index + 1) % face.indexList.Length;
            int startNode = face.indexList[index];
            int endNode = face.indexList[nextIndex];
            // Edges are directed, so 4 to 7 and 7 to 4 land in different node entries.
            this.nodeEdges[startNode].Add(endNode, element);
          }
        }
      }
      foreach (FaceNeighborSearch.ElementFaces element in allElements)
      {
        foreach (MacroSolidSurface face in element.Faces)
          this.FindNeighbor(element, face);
      }
    }
    
    /// <summary>
    /// True when every node of face also occurs in other, in any order; an empty face returns true.
    /// </summary>
    private bool ContainsAllNodes(MacroSolidSurface face, MacroSolidSurface other)
    {
      int[] indexList = face.indexList;
      for (int i = 0; i < indexList.Length; ++i)
      {
        int num = indexList[i];
        if (!other.indexList.Contains<int>(num))
          return false;
      }
      return true;
    }
    
    private bool ContainsAll(int[] indices, int[] other)
    {
      foreach (int num in indices)
      {
        if (!other.Contains<int>(num))
          return false;
      }
      return true;
    }
    
    private bool IsBoundaryFace(MacroSolidSurface face, MacroMesh mesh)
    {
      foreach (int index in face.indexList)
      {
        if (!FaceNeighborSearch.HasFlag(mesh.coords[index].type, 1U))
          return false;
      }
      return true;
    }
    
    /// <summary>
    /// Stops at the first match. A face already flagged is skipped, whether it was matched earlier
    /// from the other side or is a boundary face.
    /// </summary>
    private void FindNeighbor(FaceNeighborSearch.ElementFaces element, MacroSolidSurface face)
    {
      if (face.hasNeighbor)
        return;
      // A face whose nodes all carry flag bit 1 is treated as having a neighbour without any
      // search.
      if (this.IsBoundaryFace(face, this.macroMesh))
      {
        face.hasNeighbor = true;
      }
      else
      {
        Plane plane1 = face.GetPlane(this.macroMesh);
        int[] indexList = face.indexList;
        for (int index1 = 0; index1 < indexList.Length; ++index1)
        {
          int node = indexList[index1];
          // Candidates come only from elements owning an edge that starts at one of this face's
          // nodes, so the whole mesh is never scanned.
          foreach (FaceNeighborSearch.EdgeEntry edge in this.nodeEdges[node].edges)
          {
            foreach (FaceNeighborSearch.ElementFaces other in edge.elements)
            {
              if (other != element)
              {
                foreach (MacroSolidSurface otherFace in other.Faces)
                {
                  Plane plane2 = otherFace.GetPlane(this.macroMesh);
                  // Only faces whose normals point opposite ways pass: their dot product must lie
                  // within 1E-12 of -1.
                  if (!(Math.Abs(plane1.Normal.DotProduct(plane2.Normal) + 1.0) > 1E-12))
                  {
                    // For a triangle, the test uses the union of its nodes with a coplanar
                    // adjacent face when one is found, so face may span both.
                    if (otherFace.indexList.Length == 3)
                    {
                      int[] otherIndices = otherFace.indexList;
                      MacroSolidSurface coplanarFace = this.FindCoplanarAdjacentFace(edge, otherFace, other);
                      if (coplanarFace != null)
                      {
                        MacroSolidSurface mergedFace = this.MergeFaces(otherFace, coplanarFace);
                        if (mergedFace != null)
                          otherIndices = mergedFace.indexList;
                      }
                      if (!this.ContainsAll(face.indexList, otherIndices))
                        continue;
                      face.hasNeighbor = true;
                      otherFace.hasNeighbor = true;
                      return;
                    }
                    if (this.ContainsAllNodes(face, otherFace))
                    {
                      face.hasNeighbor = true;
                      otherFace.hasNeighbor = true;
                      return;
                    }
                  }
                }
              }
            }
          }
        }
      }
    }
    
    /// <summary>
    /// Among elements on the edge other than exclude, returns the first stored face that is not
    /// face, shares at least two nodes with it and has a normal dot product within 1E-12 of 1;
    /// otherwise null.
    /// </summary>
    private MacroSolidSurface FindCoplanarAdjacentFace(FaceNeighborSearch.EdgeEntry edge, MacroSolidSurface face, FaceNeighborSearch.ElementFaces exclude)
    {
      Plane plane1 = face.GetPlane(this.macroMesh);
      foreach (FaceNeighborSearch.ElementFaces element in edge.elements)
      {
        if (element != exclude)
        {
          foreach (MacroSolidSurface storedFace in (IEnumerable<MacroSolidSurface>) element.StoredFaces)
          {
            if (face != storedFace && this.GetSharedIndices(face, storedFace).Count >= 2)
            {
              Plane plane2 = storedFace.GetPlane(this.macroMesh);
              if (Math.Abs(plane1.Normal.DotProduct(plane2.Normal) - 1.0) < 1E-12)
                return storedFace;
            }
          }
        }
      }
      return null;
    }
    
    /// <summary>
    /// Returns one pair [position in face, position in other] for each node of face found in other,
    /// using the first match in other. Example: face [1,2,3] and other [3,5,1] give [0,2] and
    /// [2,0], a count of 2.
    /// </summary>
    private List<int[]> GetSharedIndices(MacroSolidSurface face, MacroSolidSurface other)
    {
      List<int[]> intArrayList = new List<int[]>();
      for (int index1 = 0; index1 < face.indexList.Length; ++index1)
      {
        for (int index2 = 0; index2 < other.indexList.Length; ++index2)
        {
          if (face.indexList[index1] == other.indexList[index2])
          {
            intArrayList.Add(new int[2]
            {
              index1,
              index2
            });
            break;
          }
        }
      }
      return intArrayList;
    }
    
    /// <summary>
    /// Builds a new surface from face's nodes in order, followed by other's nodes not already in
    /// face. Example: [1,2,3] and [3,1,5] give [1,2,3,5]. Neither input is changed.
    /// </summary>
    private MacroSolidSurface MergeFaces(MacroSolidSurface face, MacroSolidSurface other)
    {
      List<int> intList = new List<int>();
      int[] indexList1 = face.indexList;
      for (int index = 0; index < indexList1.Length; ++index)
      {
        int num = indexList1[index];
        intList.Add(num);
      }
      int[] indexList2 = other.indexList;
      for (int index = 0; index < indexList2.Length; ++index)
      {
        int num = indexList2[index];
        if (!((IEnumerable<int>) face.indexList).Contains<int>(num))
          intList.Add(num);
      }
      return new MacroSolidSurface(intList.ToArray());
    }
    
    /// <summary>
    /// Faces of one mesh element: StoredFaces keeps the array from GetFaces, and Faces is a list
    /// built from the same array.
    /// </summary>
    internal class ElementFaces
    {
      private MacroBaseEle macroEle;
      private List<MacroSolidSurface> faces;
      private MacroSolidSurface[] storedFaces;
      
      public ElementFaces(MacroBaseEle element, MacroSolidSurface[] faces)
      {
        this.MacroEle = element;
        this.StoredFaces = faces;
        this.Faces = ((IEnumerable<MacroSolidSurface>) faces).ToList<MacroSolidSurface>();
      }
      
      public MacroBaseEle MacroEle
      {
        get => this.macroEle;
        private set => this.macroEle = value;
      }
      
      public List<MacroSolidSurface> Faces
      {
        get => this.faces;
        private set => this.faces = value;
      }
      
      public MacroSolidSurface[] StoredFaces
      {
        get => this.storedFaces;
        private set => this.storedFaces = value;
      }
    }
    
    /// <summary>
    /// One directed edge from the owning node to endNode, with the elements whose faces use it in
    /// that direction.
    /// </summary>
    private class EdgeEntry
    {
      public int endNode;
      public List<FaceNeighborSearch.ElementFaces> elements = new List<FaceNeighborSearch.ElementFaces>();
    }
    
    private class NodeEdges
    {
      public List<FaceNeighborSearch.EdgeEntry> edges = new List<FaceNeighborSearch.EdgeEntry>();
      
      public FaceNeighborSearch.EdgeEntry Find(int endNode)
      {
        foreach (FaceNeighborSearch.EdgeEntry entry in this.edges)
        {
          if (entry.endNode == endNode)
            return entry;
        }
        return null;
      }
      
      /// <summary>
      /// Keeps one entry per end node and lists each element at most once, even when several of its
      /// faces use the same directed edge.
      /// </summary>
      public void Add(int endNode, FaceNeighborSearch.ElementFaces element)
      {
        FaceNeighborSearch.EdgeEntry entry1 = this.Find(endNode);
        if (entry1 != null)
        {
          if (entry1.elements.Contains(element))
            return;
          entry1.elements.Add(element);
        }
        else
        {
          FaceNeighborSearch.EdgeEntry entry2 = new FaceNeighborSearch.EdgeEntry();
          entry2.endNode = endNode;
          entry2.elements.Add(element);
          this.edges.Add(entry2);
        }
      }
    }
  }
}
