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
            double num18 = mat[1, 0] * this.y;
            double num16 = (mat[0, 0] * this.x) + num18;
            double num15 = (mat[2, 0] * this.z) + num16;
            double num14 = mat[3, 0] + num15;
            double num13 = mat[1, 1] * this.y;
            double num12 = (mat[0, 1] * this.x) + num13;
            double num11 = (mat[2, 1] * this.z) + num12;
            double num10 = mat[3, 1] + num11;
            double num9 = mat[1, 2] * this.y;
            double num8 = (mat[0, 2] * this.x) + num9;
            double num7 = (mat[2, 2] * this.z) + num8;
            double num6 = mat[3, 2] + num7;
            double num5 = mat[1, 3] * this.y;
            double num4 = (mat[0, 3] * this.x) + num5;
            double num3 = (mat[2, 3] * this.z) + num4;
            // num2 is the homogeneous w; with an affine mat it is 1, and if it is 0 the divisions
            // below give infinities or NaN.
            double num2 = mat[3, 3] + num3;
            double num32 = num14;
            double num31 = num10;
            this.x = num32 / num2;
            this.y = num31 / num2;
            this.z = num6 / num2;
            // Multiplying by invMat with the indices swapped applies its transpose, the
            // inverse-transpose that keeps normals perpendicular to surfaces under non-uniform
            // scaling.
            double num30 = invMat[0, 1] * this.ny;
            double num29 = (invMat[0, 0] * this.nx) + num30;
            double num28 = (invMat[0, 2] * this.nz) + num29;
            double num27 = invMat[1, 1] * this.ny;
            double num26 = (invMat[1, 0] * this.nx) + num27;
            double num25 = (invMat[1, 2] * this.nz) + num26;
            double num24 = invMat[2, 1] * this.ny;
            double num23 = (invMat[2, 0] * this.nx) + num24;
            double num22 = (invMat[2, 2] * this.nz) + num23;
            double num20 = num25;
            double num19 = num28;
            double d = Math.Sqrt(((num20 * num20) + (num19 * num19)) + (num22 * num22));
            // A normal that collapses to zero length is left as it was, so nx, ny and nz hold the
            // untransformed values.
            if (d > double.Epsilon)
            {
                double num21 = num19;
                double num36 = num20;
                double num35 = num22;
                this.nx = num21 / d;
                this.ny = num36 / d;
                this.nz = num35 / d;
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
