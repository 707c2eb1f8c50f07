using Brivelin.CyAEC.Elements.Term;
using Brivelin.CyCore;
using Brivelin.CyCore.Annotations;
using Brivelin.CyCore.Assistance;
using Brivelin.CyCore.Geometry;
using Brivelin.CyCore.Tools;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using System;
using System.Drawing;
using System.Windows.Forms;
using Brivelin.CyutilWin32;

namespace Brivelin.CyAEC.Elements.Surfaces
{
    /// <summary>
    /// Handles constraining in surfaces.
    /// </summary>
    public class ToolConstraintSurface : ToolConstraintPlane
    {
        /// <summary>
        /// Initalizes a new instance of the <see cref="ToolConstraintSurface"/> class using a passed parameters.
        /// </summary>
        /// <param name="plane">Plane to use constraining in.</param>
        public ToolConstraintSurface(Plane plane) : base(plane)
        {
        }

        /// <summary>
        /// Constrains the point with respect to the passed tool.
        /// </summary>
        /// <param name="tool">Tool providing the values.</param>
        /// <param name="point">Point that has been constrained.</param>
        /// <returns>True if the point has been constrained.</returns>
        public override Boolean ConstrainPoint(Tool tool, ref Vector3 point)
        {
            // A null point is never constrained.
            if (point != null)
            {
                // The incoming height is saved first so it can be restored after the plane
                // projection.
                double prevZ = point.z;
                if (base.ConstrainPoint(tool, ref point) == true)
                {
                    // In the top view the point keeps its original z, so picking in plan view does
                    // not flatten it onto the plane height; in other views the constrained z is
                    // kept.
                    if (tool.StartViewMap.ViewMan is ViewManTopView)
                    {
                        point.z = prevZ;
                    }

                    return true;
                }
            }
            return false;
        }
    }
}
