using Torvolio.CyMath;

namespace Torvolio.CyCore
{
    /// <summary>
    /// event data for a rotated base object: the rotation's center, axis and angle
    /// </summary>
    public class BaseObjectEventDataRotated {
      private readonly Vector3 center;
      private readonly Vector3 axis;
      private readonly double angle;
      // constructor, sets data members
      public BaseObjectEventDataRotated(Vector3 center, Vector3 axis, double angle) {
        this.center = center;
        this.axis = axis;
        this.angle = angle;
      }

      public Vector3 Center { get { return this.center; } }

      public Vector3 Axis { get { return this.axis; } }

      public double Angle { get { return this.angle; } }
    }
}
