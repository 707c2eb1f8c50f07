using System;
using System.Collections;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using System.Collections.Generic;

namespace Rendering.GL
{
/// <summary>
/// OpenGL renderer.
/// </summary>
internal partial class GLRenderer : RendererBase {

  /// <summary>
  /// Comparator that sorts scene nodes by distance to camera.
  /// </summary>
  private class DistanceComparer : IComparer {

    /// <summary>
    /// Camera position.
    /// </summary>
    Vector3 cameraPosition;

    /// <summary>
    /// Constructs the comparator from given camera.
    /// </summary>
    internal DistanceComparer(ICameraNode camera) {
      // The position is read only here, so a moved camera needs a new comparer for the sort to use
      // its current position.
      cameraPosition = camera.Position;
    }
    public int Compare(Object x, Object y) {
      // Both arguments must be ISceneNode, otherwise the cast throws InvalidCastException.
      ISceneNode xNode = (ISceneNode)x;
      ISceneNode yNode = (ISceneNode)y;
      double xDist = cameraPosition.GetDistanceTo(xNode.GetWorldPosition());
      double yDist = cameraPosition.GetDistanceTo(yNode.GetWorldPosition());
      // Distances within 0.00001 count as equal, so nodes at nearly the same depth get no defined
      // order.
      if (Util.NearEqual(xDist, yDist, 0.00001d))
        return 0;
      // A farther x returns -1, so nodes sort farthest first: a node 10 units away comes before
      // one 4 units away.
      return yDist < xDist ? -1 : 1;
    }
  } // class DistanceComparer

  /// <summary>
  /// Stores the communication info of a specific camera node to a specific geometry.
  /// </summary>
  private class VertexCacheEntry {
    /// <summary>
    /// ID of vertex VBO.
    /// </summary>
    public int vertexID;
    /// <summary>
    /// ID of normal VBO.
    /// </summary>
    public int normalID;
    /// <summary>
    /// ID of texture coordinate VBO.
    /// </summary>
    public int texcoordID;
    /// <summary>
    /// ID of face normal VBO.
    /// </summary>
    public int faceNormalID;
    /// <summary>
    /// Could contain tangent info for different bump mapping.
    /// </summary>
    public float[] tangents;
    /// <summary>
    /// Frame when this was synchronized last.
    /// </summary>
    public int lastFrame;
  } // class VertexCacheEntry

  /// <summary>
  /// Maps camera nodes to their communication info.
  /// </summary>
  private class VertexCache : Dictionary<Guid, GLRenderer.VertexCacheEntry> {
  } // class VertexCache
} // class GLRenderer
} // namespace Rendering.GL
