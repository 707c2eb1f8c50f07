/*
 * Pairs a roof surface polygon with optional hatch lines for display. The hatch is a set of
 * parallel segments laid perpendicular to the reference edge of the roof section that owns the
 * surface, placed 0.5 apart along that edge. The segments are clipped to the surface outline with
 * its holes removed. Hatch lines are built only once, in the constructor, and are kept in the
 * public list.
 */
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.GeoTools;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;

namespace DortaRo.Common.Tools
{
    public class RepRoofSurface
    {
        public CyRoofSurface roofSurface;
        /// <summary>
        /// This list stays empty when no hatch was requested or when hatch creation failed before
        /// any segment was added.
        /// </summary>
        public System.Collections.Generic.List<Line3> hatchLines = new System.Collections.Generic.List<Line3>();

        public RepRoofSurface(CyRoofSurface surface, bool createHatch)
        {
            roofSurface = surface;
            if (createHatch)
            {
                CreateRoofHatch();
            }
        }

        private void CreateRoofHatch()
        {
            // Any exception is swallowed, leaving hatchLines with whatever segments were added
            // before it. The object is still usable without a hatch.
            try
            {
                double step = 0.5;
                // A surface whose Tag is not a BaseRoofSurface gets no hatch. Otherwise the
                // reference edge of the owning section sets the hatch direction.
                if (!(((Poly3W)roofSurface).Tag is BaseRoofSurface baseRoofSurface)) return;
                var baseRoofSection = (((AECElement)baseRoofSurface).FindParent(typeof(BaseRoofSection)) as BaseRoofSection);
                var referenceEdge = ((RoofSection)baseRoofSection.SectionProperties.Data).ReferenceEdge;
                RayXYZ rayXYZ = new RayXYZ(true, referenceEdge.p1, referenceEdge.p2);
                Vector3 direction = Vector3.Normalize(rayXYZ.Dir);
                // Rotating the normalized edge direction by 90 degrees in the XY plane, with z set
                // to 0, gives the direction of each hatch line.
                Vector3 perpendicular = new Vector3(0.0 - direction.y, direction.x, 0.0);
                double minLambda = 1E+99;
                double maxLambda = -1E+99;
                double lambda = 0.0;
                // The smallest and largest lambda of the outline points, measured relative to the
                // edge ray, bound where hatch lines are placed.
                foreach (Vector3 point in roofSurface.Points)
                {
                    lambda = RayXYZ.GetLambdaPlumb(rayXYZ, point);
                    if (lambda < minLambda)
                    {
                        minLambda = lambda;
                    }
                    if (lambda > maxLambda)
                    {
                        maxLambda = lambda;
                    }
                }
                // The first line sits one step in from the minimum, and the loop stops just short
                // of the maximum. For example, a span of 0 to 2.0 gives lines at 0.5, 1.0 and 1.5,
                // because 2.0 is not below 1.99.
                minLambda += step;
                maxLambda -= 0.01;
                RayXYZArray axes = new RayXYZArray();
                for (double position = minLambda; position < maxLambda; position += step)
                {
                    Vector3 org = rayXYZ.Org + direction * position;
                    // Each axis starts on the edge line at its position and points along the
                    // perpendicular. Clipping then decides how far it actually extends.
                    RayXYZ item = new RayXYZ(withDir: false, org, perpendicular);
                    axes.Add(item);
                }
                Poly3List holes = new Poly3List();
                if (roofSurface.Holes != null && roofSurface.Holes.Count > 0)
                {
                    for (int i = 0; i < roofSurface.Holes.Count; i++)
                    {
                        holes.Add(roofSurface.Holes[i]);
                    }
                }
                // ClippAxisList cuts the axes to the surface with its holes removed. Each ray it
                // returns becomes one hatch segment running from Org to End.
                RayXYZArray clippedAxes = AxisClipping.ClippAxisList(axes, roofSurface, holes);
                if (clippedAxes != null)
                {
                    foreach (RayXYZ ray in clippedAxes.Rays)
                    {
                        var item = new Line3(ray.Org.Clone() as Vector3, ray.End);
                        hatchLines.Add(item);
                    }
                }
            }
            catch
            {
            }
        }
    }
}
