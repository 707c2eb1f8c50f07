// ---------------------------------------------------------------------
// Interface for accelerated scene nodes
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using Torvolio.CyMath;
  using Torvolio.CyVisu.Geometry;

  // @interface IDisplayList
  public interface IDisplayList
  {

    /// <summary>
    /// Triangle mesh that a renderer can draw directly; counts and indexes run from zero to Count
    /// minus one.
    /// </summary>
    int VertexCount					// @fn int VertexCount { get; }
    {
      get;
    }

    VertexArray Vertices				// @fn IDisplayList::VertexArray Vertices { get; }
    {
      get;
    }

    int FaceCount					// @fn int FaceCount { get; }
    {
      get;
    }

    /// <summary>
    /// Three vertex indexes for each face, so it holds FaceCount times three entries.
    /// </summary>
    int[] Faces						// @fn int[] Faces { get; }
    {
      get;
    }

    /// <summary>
    /// Normal vector per face, three floats per face, in the same order as Faces.
    /// </summary>
    float[] FaceNormals					// @fn float[] FaceNormals { get; }
    {
      get;
    }

    int EdgeCount					// @fn int EdgeCount { get; }
    {
      get;
    }

    /// <summary>
    /// Edges between vertices, used for wireframe and hidden-line drawing.
    /// </summary>
    VertexEdge[] Edges					// @fn VertexEdge[] Edges { get; }
    {
      get;
    }

    IMaterial Material
    {
      get;				// @fn IMaterial Material { get; }
      set;				// @fn IMaterial Material { set; }
    }

    /// <summary>
    /// Scene node that owns this mesh, so a hit on the mesh maps back to an object.
    /// </summary>
    ISceneNode SceneNode
    {
      get;				// @fn ISceneNode SceneNode { get; }
    }

    /// <summary>
    /// Writes the result into vtx, which must not be null.
    /// </summary>
    void GetVertex(int index, Vector3 vtx);
    					// @fn void GetVertex(int index, Vector3 vtx);

    void GetNormal(int index, Vector3 nrm);
    					// @fn void GetNormal(int index, Vector3 nrm);

    void GetTexcoord(int index, Vector2 tex);
    					// @fn void GetTexcoord(int index, Vector2 tex);

    void GetFace(int index, ref int vtx0, ref int vtx1, ref int vtx2);
    					// @fn void GetFace(int index, ref int vtx0, ref int vtx1, ref int vtx2);

    void GetEdge(int index, ref VertexEdge edge);
    					// @fn void GetEdge(int index, ref VertexEdge edge);

    void GetFaceNormal(int index, Vector3 fnrm);
    					// @fn void GetFaceNormal(int index, Vector3 fnrm);

    bool Intersection(Ray ray, Vector3 pos, Vector3 nrm, Vector2 tex, out int face);
                               // @fn bool Intersection(Ray ray, Vector3 pos, Vector3 nrm, Vector2 tex, out int face);

    bool Intersects(Ray ray);		// @fn bool Intersects(Ray ray);

    /// <summary>
    /// Finds the edge between the two vertices.
    /// </summary>
    int FindEdge(int v1, int v2);	// @fn int FindEdge(int v1, int v2);

  }

}
