/*
 * A 3D vector reused as a drag point record: x holds the distance, y the overhang and z the angle,
 * each readable through a matching property. The point type goes into Tag as a DoubleObject of its
 * integer value, so an enum member with value 2 is stored as 2.0.
 */
using System.Reflection;

using Torvolio.CyMath;

namespace C1Roof
{
    [DefaultMember("Item")]
    public class C1RoofDragPoint
        : Brivelin.CyMath.Vector3
    {
        //// Konstruktoren
        public C1RoofDragPoint(double distanceX, double overhangY, double angle, eC1RoofDragPointType type)
            : base()
        {
            this.x = distanceX;
            this.y = overhangY;
            this.z = angle;
            this.Tag = ((object) new DoubleObject((double) (int) type));
            return;
        }

        //// Eigenschaften
        public double DistanceX
        {
            get
            {
                return this.x;
            }
        }

        public double OverhangY
        {
            get
            {
                return this.y;
            }
        }

        public double Angle
        {
            get
            {
                return this.z;
            }
        }
    }
}
