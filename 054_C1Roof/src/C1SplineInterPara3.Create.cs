using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace C1Roof
{
    public partial class C1SplineInterPara3
    {
        /// <summary>
        /// Interpolating parametric cubic spline through the points, cntPoints samples; mode 1 uses
        /// left and right as end directions (see CySplineInterPara3.Create).
        /// </summary>
        public static Vector2List Create(int mode, Vector2 left, Vector2 right, int cntPoints, Vector2List Points)
        {
            return Torvolio.CyRoof.CySplineInterPara3.Create(mode, left, right, cntPoints, Points);
        }
    }
}
