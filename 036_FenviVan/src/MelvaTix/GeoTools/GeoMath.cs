namespace FenviVan.MelvaTix.GeoTools
{
    using System;
    using Torvolio.CyMath;

    /// <summary>
    /// Geometrical class containing usefull methods for calculation.
    /// </summary>
    public class GeoMath
    {
        /// <summary>
        /// Rotations the x, y and z rotation values to degrees.
        /// </summary>
        /// <param name="rot">3D Vector to store degree rotation values.</param>
        public static void RotationsToDegrees(Vector3 rot)
        {
            // This factor converts radians to degrees. The vector is changed in place.
            double pi = 180 / Math.PI;
            rot.x *= pi;
            rot.y *= pi;
            rot.z *= pi;
            // Each angle is wrapped once, which is enough for Atan2 results within ±180°. For
            // example, -90° becomes 270°.
            if (rot.x < 0)
            {
                rot.x += 360;
            }
            else if (rot.x > 360)
            {
                rot.x -= 360;
            }

            if (rot.y < 0)
            {
                rot.y += 360;
            }
            else if (rot.y > 360)
            {
                rot.y -= 360;
            }

            if (rot.z < 0)
            {
                rot.z += 360;
            }
            else if (rot.z > 360)
            {
                rot.z -= 360;
            }
        }

        /// <summary>
        /// Calculates the rotation for given coordinates in 3D Space.
        /// </summary>
        /// <param name="P1">First 3D Vector.</param>
        /// <param name="P2">Second 3D Vector.</param>
        /// <param name="P3">Third 3D Vector.</param>
        /// <param name="inDegrees">Flag if values shall be calculated in degrees.</param>
        /// <returns>A 3D Vector containing the rotation angles.</returns>
        public static Vector3 CalcRotations(Vector3 P1, Vector3 P2, Vector3 P3, bool inDegrees)
        {
            Vector3 diff = P2 - P1;
            Vector3 angles = null;
            // h0 is the length of the direction in the XY plane, and h1 is its full length.
            double h0 = Math.Sqrt((diff.x * diff.x) + (diff.y * diff.y));
            double h1 = Math.Sqrt((h0 * h0) + (diff.z * diff.z));
            // If P1 and P2 coincide, no direction exists, and the result is null.
            if (h1 < 1e-5)
            {
                return null;
            }

            // A near-vertical direction has no heading, so the z rotation is zero. Only the tilt
            // about y and the roll from P3 are worked out.
            if (h0 / h1 < 1e-5)
            {
                double rot1 = Math.Atan2(diff.z, 0.0);
                var temp = (Matrix34.Translation(-P1.x, -P1.y, -P1.z) * Matrix34.RotationY(
                    Math.Cos(-rot1), Math.Sin(-rot1))).MultPoint(P3);
                // If P3 lies on the direction line, the roll cannot be determined and is set to
                // zero.
                if (Math.Abs(temp.z) < 1e-5 && Math.Abs(temp.y) < 1e-5)
                {
                    angles = new Vector3(0, rot1, 0);
                }
                else
                {
                    angles = new Vector3(
                        -Math.Atan2(temp.z, temp.y),
                        rot1,
                        0.0);
                }

                if (inDegrees)
                {
                    RotationsToDegrees(angles);
                }
            }
            else
            {
                // The heading and tilt are negated when moving P3 into the local frame. Its y and
                // z there then give the roll about the direction.
                double rot3 = -Math.Atan2(diff.y, diff.x);
                double rot2 = Math.Atan2(diff.z, h0);

                var temp = (Matrix34.Translation(-P1.x, -P1.y, -P1.z) *
                    Matrix34.RotationZ(Math.Cos(-rot3), Math.Sin(-rot3)) *
                    Matrix34.RotationY(Math.Cos(-rot2), Math.Sin(-rot2))).MultPoint(P3);
                if (Math.Abs(temp.z) < 1e-5 && Math.Abs(temp.y) < 1e-5)
                {
                    angles = new Vector3(0, rot2, rot3);
                }
                else
                {
                    angles = new Vector3(
                        -Math.Atan2(temp.z, temp.y),
                        rot2,
                        rot3);
                }

                if (inDegrees)
                {
                    RotationsToDegrees(angles);
                }
            }

            return angles;
        }

        /// <summary>
        /// Returns the point intersecting line by point and normal of plane within the plane.
        /// </summary>
        /// <param name="pl">A plane given by plane normal and origin defining the plane.</param>
        /// <param name="point">A 3D Vector being a point in space.</param>
        /// <returns>Returns a 3D Vector being a intersection point.</returns>
        public static Vector3 GetPlumbPointToPlane(PlanePN pl, Vector3 point)
        {
            // A line through the point along the plane normal is cut with the plane, giving the
            // foot of the perpendicular.
            return Vector3.IntersectionLinePlane(point, point + pl.Normal, pl.Point, pl.Normal);
        }

        /// <summary>
        /// Gets the angle between XY-plane and a normal vector.
        /// </summary>
        /// <param name="n">A 3D Vector being a normal vector.</param>
        /// <returns>Radians of the angle.</returns>
        public static double GetAngleToXYPlaneFromNormalVector(Vector3 n)
        {
            // xy is the horizontal part of the normal. The angle is measured from the vertical, so
            // (0,0,1) gives 0 and a horizontal normal gives 90°.
            double xy = Math.Sqrt((n.x * n.x) + (n.y * n.y));
            if (xy < 1e-8)
            {
                if (n.z > 0)
                {
                    return 0;
                }
                else
                {
                    return 0;
                }
            }
            else if (n.z < 1e-8)
            {
                return Math.Atan2(xy, Math.Abs(n.z));
            }
            else
            {
                return Math.Atan2(xy, Math.Abs(n.z));
            }
        }
    }
}
