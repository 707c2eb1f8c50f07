namespace Torvolio.CyOpenSolid
{
    using System;

    /// <summary>
    /// A corner of a kernel polygon: position, normal (pointing out of the solid) and texture
    /// coordinates, all in kernel units.
    /// </summary>
    internal sealed class KernelVertex
    {
        public double x;
        public double y;
        public double z;
        public double nx;
        public double ny;
        public double nz;
        public double u;
        public double v;

        public KernelVertex(double x, double y, double z)
        {
            this.x = x;
            this.y = y;
            this.z = z;
        }

        public KernelVertex(KernelVertex source)
        {
            this.x = source.x;
            this.y = source.y;
            this.z = source.z;
            this.nx = source.nx;
            this.ny = source.ny;
            this.nz = source.nz;
            this.u = source.u;
            this.v = source.v;
        }

        public void Flip()
        {
            this.nx = -this.nx;
            this.ny = -this.ny;
            this.nz = -this.nz;
        }

        /// <summary>
        /// The point at parameter t on the way from this vertex to other (t = 0 gives this vertex).
        /// </summary>
        public KernelVertex Interpolate(KernelVertex other, double t)
        {
            KernelVertex result = new KernelVertex(
                this.x + (other.x - this.x) * t,
                this.y + (other.y - this.y) * t,
                this.z + (other.z - this.z) * t);
            result.nx = this.nx + (other.nx - this.nx) * t;
            result.ny = this.ny + (other.ny - this.ny) * t;
            result.nz = this.nz + (other.nz - this.nz) * t;
            result.u = this.u + (other.u - this.u) * t;
            result.v = this.v + (other.v - this.v) * t;
            return result;
        }

        public bool SamePosition(KernelVertex other, double tolerance)
        {
            return Math.Abs(this.x - other.x) <= tolerance && Math.Abs(this.y - other.y) <= tolerance && Math.Abs(this.z - other.z) <= tolerance;
        }
    }
}
