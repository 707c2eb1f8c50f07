/*
 * Static factory that returns the solver, material and boundary objects behind their IFvm
 * interfaces, so callers never name the concrete classes.
 */
using DraraLio.FemMath;


namespace DraraLio.FVM
{
    public class FvmHeat
    {
        public FvmHeat()
        {
        }

        /// <summary>
        /// Create 2D Heat Solver
        /// </summary>
        public static IFvmHeat2D CreateHeatSolver2D()
        {
            return new A.FvmHeat2DSolver();
        }

        public static IFvmMaterial CreateMaterial()
        {
            return new A.FvmMaterial();
        }

        /// <summary>
        /// The two components become the boundary's direction vector.
        /// </summary>
        public static IFvmBoundary CreateBoundary(double dirX, double dirY)
        {
            return new A.FvmBoundaryCell(dirX, dirY);
        }
    }
}
