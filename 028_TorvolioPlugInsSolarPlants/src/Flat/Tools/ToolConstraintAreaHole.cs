/*
 * Hover-picking constraint for ToolRemoveAreaHole in 2D views. On each constrained point, it sets
 * CurrentPoly to the first hole polygon that contains the point, or to null when none does. The
 * point itself is never moved, and the method always returns false.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    public class ToolConstraintAreaHole : ToolConstraint
    {
        public override bool ConstrainPoint(Tool tool, ref Vector3 point)
        {
            var viewMan = tool.CurrentViewMap.ViewMan as ViewMan2D;
            var tRemove = tool as ToolRemoveAreaHole;
            // Other tools, and views that are not ViewMan2D, leave CurrentPoly untouched.
            if (tRemove != null && viewMan != null)
            {
                tRemove.CurrentPoly = null;
                // The point and each hole are converted into view coordinates, so containment is
                // tested as seen in the view.
                Vector3 pointEx = viewMan.WCtoViewManC(point);
                foreach (var item in tRemove.AreaHoles)
                {
                    foreach (Poly3 p in item.Value)
                    {
                        if (viewMan.WCtoViewManC(p).IsPointInside(pointEx))
                        {
                            tRemove.CurrentPoly = p;
                            break;
                        }
                    }
                    // Stops scanning the remaining entries once an inner loop has found a hit.
                    if (tRemove.CurrentPoly != null)
                        break;
                }
            }
            return false;
        }
    }
}
