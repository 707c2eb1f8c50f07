namespace DraraLio.FVM
{
    /// <summary>
    /// A boundary face of the finite volume grid.
    /// </summary>
    public interface IFvmBoundary
    {
        void SetAsAdiabat();

        void SetAsRobin(double t, double Rs);

        void SetHeatFlux(double q);
    }
}
