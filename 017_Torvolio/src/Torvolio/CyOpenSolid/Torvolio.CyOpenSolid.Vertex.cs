namespace Torvolio.CyOpenSolid
{
    using Torvolio.CyMath;
    using System;

    public struct Vertex
    {
        public double x;
        public double y;
        public double z;
        public double u;
        public double v;
        public double nx;
        public double ny;
        public double nz;

        /// <summary>
        /// Maps the position through mat as a row vector (translation in row 3) and the normal
        /// through invMat, then renormalizes the normal.
        /// </summary>
        public void Transform(Matrix4 mat, Matrix4 invMat)
        {
            double xFromY = mat[1, 0] * this.y;
            double xFromXY = (mat[0, 0] * this.x) + xFromY;
            double xFromXYZ = (mat[2, 0] * this.z) + xFromXY;
            double newX = mat[3, 0] + xFromXYZ;
            double yFromY = mat[1, 1] * this.y;
            double yFromXY = (mat[0, 1] * this.x) + yFromY;
            double yFromXYZ = (mat[2, 1] * this.z) + yFromXY;
            double newY = mat[3, 1] + yFromXYZ;
            double zFromY = mat[1, 2] * this.y;
            double zFromXY = (mat[0, 2] * this.x) + zFromY;
            double zFromXYZ = (mat[2, 2] * this.z) + zFromXY;
            double newZ = mat[3, 2] + zFromXYZ;
            double wFromY = mat[1, 3] * this.y;
            double wFromXY = (mat[0, 3] * this.x) + wFromY;
            double wFromXYZ = (mat[2, 3] * this.z) + wFromXY;
            // w is the homogeneous coordinate; with an affine mat it is 1, and if it is 0 the divisions
            // below give infinities or NaN.
            double w = mat[3, 3] + wFromXYZ;
            this.x = newX / w;
            this.y = newY / w;
            this.z = newZ / w;
            // Multiplying by invMat with the indices swapped applies its transpose, the
            // inverse-transpose that keeps normals perpendicular to surfaces under non-uniform
            // scaling.
            double nxFromY = invMat[0, 1] * this.ny;
            double nxFromXY = (invMat[0, 0] * this.nx) + nxFromY;
            double newNx = (invMat[0, 2] * this.nz) + nxFromXY;
            double nyFromY = invMat[1, 1] * this.ny;
            double nyFromXY = (invMat[1, 0] * this.nx) + nyFromY;
            double newNy = (invMat[1, 2] * this.nz) + nyFromXY;
            double nzFromY = invMat[2, 1] * this.ny;
            double nzFromXY = (invMat[2, 0] * this.nx) + nzFromY;
            double newNz = (invMat[2, 2] * this.nz) + nzFromXY;
            double d = Math.Sqrt(((newNy * newNy) + (newNx * newNx)) + (newNz * newNz));
            // A normal that collapses to zero length is left as it was, so nx, ny and nz hold the
            // untransformed values.
            if (d > double.Epsilon)
            {
                this.nx = newNx / d;
                this.ny = newNy / d;
                this.nz = newNz / d;
            }
        }

        /// <summary>
        /// Texture coordinates from the position (in the frame of the solid's node): mode 1 planar,
        /// onto the axis plane the normal is most square to; mode 2 planar for faces facing along z
        /// (cylinder top and bottom), cylindrical for the others; mode 3 cylindrical about the z
        /// axis (u the arc length round the axis, v the height). Mode 0 keeps u and v.
        /// </summary>
        public void CalculateUV(int calcMode)
        {
            double ax = Math.Abs(this.nx);
            double ay = Math.Abs(this.ny);
            double az = Math.Abs(this.nz);
            switch (calcMode)
            {
                case 1:
                    this.SetPlanarUV(ax, ay, az);
                    break;
                case 2:
                    if (az >= ax && az >= ay)
                    {
                        this.u = this.x;
                        this.v = this.y;
                    }
                    else
                    {
                        this.SetCylindricalUV();
                    }
                    break;
                case 3:
                    this.SetCylindricalUV();
                    break;
            }
        }

        private void SetPlanarUV(double ax, double ay, double az)
        {
            if (az >= ax && az >= ay)
            {
                this.u = this.x;
                this.v = this.y;
            }
            else if (ay >= ax)
            {
                this.u = this.x;
                this.v = this.z;
            }
            else
            {
                this.u = this.y;
                this.v = this.z;
            }
        }

        private void SetCylindricalUV()
        {
            double radius = Math.Sqrt((this.x * this.x) + (this.y * this.y));
            this.u = (radius > 0.0) ? Math.Atan2(this.y, this.x) * radius : 0.0;
            this.v = this.z;
        }

        /// <summary>
        /// Inverts mat on every call; when transforming many vertices, compute the inverse once and
        /// use the two-argument overload.
        /// </summary>
        public void Transform(Matrix4 mat)
        {
            Matrix4 invMat = mat.Inverse();
            this.Transform(mat, invMat);
        }
    }
}
