namespace Torvolio.CyOpenSolid
{
    using System;

    /// <summary>
    /// Oriented plane of the kernel: the points p with n·p = w; the normal points out of the solid.
    /// </summary>
    internal sealed class KernelPlane
    {
        /// <summary>
        /// Distance (in kernel units) within which a point counts as lying on a plane. It is below the 1e-05
        /// kernel units (1e-06 m) by which the terrain lifts a terrain element's base slab over the ground,
        /// whose half surface is the element's area (BaseTerrain).
        /// </summary>
        public const double Epsilon = 1E-06;

        public double nx;
        public double ny;
        public double nz;
        public double w;

        public KernelPlane(double nx, double ny, double nz, double w)
        {
            this.nx = nx;
            this.ny = ny;
            this.nz = nz;
            this.w = w;
        }

        public KernelPlane(KernelPlane source) : this(source.nx, source.ny, source.nz, source.w)
        {
        }

        public double Distance(double x, double y, double z)
        {
            return this.nx * x + this.ny * y + this.nz * z - this.w;
        }

        public double Distance(KernelVertex vertex)
        {
            return this.Distance(vertex.x, vertex.y, vertex.z);
        }

        public void Flip()
        {
            this.nx = -this.nx;
            this.ny = -this.ny;
            this.nz = -this.nz;
            this.w = -this.w;
        }

        public bool SameAs(KernelPlane other, double angleTolerance, double distanceTolerance)
        {
            return Math.Abs(this.nx - other.nx) <= angleTolerance && Math.Abs(this.ny - other.ny) <= angleTolerance && Math.Abs(this.nz - other.nz) <= angleTolerance && Math.Abs(this.w - other.w) <= distanceTolerance;
        }
    }
}
