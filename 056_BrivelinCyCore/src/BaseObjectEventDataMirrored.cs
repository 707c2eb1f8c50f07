using Torvolio.CyMath;

namespace Torvolio.CyCore
{
    /// <summary>
    /// event data for a mirrored base object: the mirror axis (center and direction) or the mirror plane
    /// </summary>
    public class BaseObjectEventDataMirrored {
      private readonly Vector3 center;
      private readonly Vector3 axis;
      private readonly Plane plane;
      // constructors, set data members
      public BaseObjectEventDataMirrored(Vector3 center, Vector3 axis) {
        this.center = center;
        this.axis = axis;
      }

      public BaseObjectEventDataMirrored(Plane plane) {
        this.plane = plane;
      }

      public Vector3 Center { get { return this.center; } }

      public Vector3 Axis { get { return this.axis; } }

      /// <summary>
      /// The mirror plane; null when the object was mirrored at an axis.
      /// </summary>
      public Plane Plane { get { return this.plane; } }
    }
}
