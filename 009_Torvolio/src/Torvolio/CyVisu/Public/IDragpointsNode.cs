using System.Collections.Generic;
using Torvolio.CyMath;

namespace Torvolio.CyVisu.Public
{
  /// <summary>
  /// A scene node that shows the drag points of an object: the points are its snap points (so
  /// the renderer marks them and the cursor snaps to them), and DragCoordinates keeps them in
  /// the order they were given, for lookups by index.
  /// </summary>
  public interface IDragpointsNode : ISceneNode
  {
    DragpointsType DragType { get; }

    List<Vector3> DragCoordinates { get; }

    /// <summary>
    /// The points are the corners of a closed polygon.
    /// </summary>
    bool Closed { get; }
  }
}
